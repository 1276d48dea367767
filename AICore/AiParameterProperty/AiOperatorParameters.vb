' Keeps an ordered list of AiParameterProperty items and presents them to designers and property
' grids as if each item were a property of the collection itself. Items come in through Add or the
' Item indexer, and Remove takes them out by name. When a grid asks for properties with an
' attribute filter, GetProperties wraps each item in an AiParameterPropertyDescriptor, in list
' order, so each item shows up as its own row. All other descriptor queries go to the standard
' TypeDescriptor behaviour for the class.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Namespace AiParameterProperty
Public Class AiOperatorParameters
    Inherits CollectionBase
    Implements ICustomTypeDescriptor


    Public Sub Add(ByVal Value As AiParameterProperty)
        List.Add(Value)
    End Sub

    ''' <summary>
    ''' Removes only the first item whose Name equals the given name. If no item matches, nothing
    ''' happens.
    ''' </summary>
    Public Sub Remove(ByVal Name As String)
        Dim enumerator As IEnumerator = List.GetEnumerator()

        While enumerator.MoveNext
            Dim parameter As AiParameterProperty = CType(enumerator.Current, AiParameterProperty)
            If parameter.Name = Name Then
                ' Returning right after the removal matters, because the enumerator is no longer
                ' valid once the underlying list has changed.
                List.Remove(parameter)

                Return
            End If
        End While
    End Sub

    Public Default Property Item(ByVal index As Integer) As AiParameterProperty
        Get
            ' An index outside 0 to Count - 1 makes the underlying list throw. The setter replaces
            ' the item at that position and does not insert a new one.
            Return CType(List(index), AiParameterProperty)
        End Get
        Set(ByVal Value As AiParameterProperty)
            List(index) = Value
        End Set
    End Property

#Region "Implements ICustomTypeDescriptor "
    Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        ' The True argument makes TypeDescriptor skip this class's own custom descriptor, so these
        ' delegating calls do not loop back into themselves.
        Return TypeDescriptor.GetClassName(Me, True)
    End Function
    Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function
    Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function
    Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function
    Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function
    Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function
    Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function
    Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' For an empty collection Count - 1 is -1, so the array has no elements and an empty
        ' collection of descriptors is returned.
        Dim properties(Me.Count - 1) As PropertyDescriptor
        Dim i As Integer = 0
        Do While i < Me.Count
            Dim prop As AiParameterProperty = Me(i)
            ' Every item gets a descriptor whatever the filter is. The attributes are handed on to
            ' the descriptor and are not used to filter here.
            properties(i) = New AiParameterPropertyDescriptor(prop, attributes)
            i = i + 1
        Loop
        Return New PropertyDescriptorCollection(properties)
    End Function

    Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' The overload without a filter returns the class's reflected members, not the items.
        Return TypeDescriptor.GetProperties(Me, True)
    End Function

    Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        ' The collection is given as the owner of every descriptor, including the per-item ones.
        Return Me
    End Function
#End Region
End Class
End Namespace
