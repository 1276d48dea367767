Imports System.ComponentModel
Imports System.Globalization
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Namespace AiParameterProperty
''' <summary>
''' Drop-down editor that shows a NumericUpDown for a numeric parameter. The allowed range is fixed
''' when the editor is built.
''' </summary>
Public Class AiParametersValueEditor
    Inherits UITypeEditor

    Dim m_MinValue As Decimal = 0.0
    Dim m_MaxValue As Decimal = 0.0
    Dim m_ValueType As Type = Nothing
    Private m_Editoer As New NumericUpDown()
    ''' <summary>
    ''' Both bounds are read through their text form, so any object whose ToString parses as a
    ''' Decimal is accepted. Bounds given in reverse order are swapped, so the minimum is never
    ''' above the maximum.
    ''' </summary>
    Public Sub New(ByVal nMinValue As Object, ByVal nMaxValue As Object, ByVal nParaType As Type)
        Me.m_MinValue = Convert.ToDecimal(nMinValue.ToString)
        Me.m_MaxValue = Convert.ToDecimal(nMaxValue.ToString)
        ' temp keeps the original minimum so it can still be moved into the maximum after the
        ' minimum is overwritten.
        Dim temp As Decimal = Me.m_MinValue
        If Me.m_MinValue <= Me.m_MaxValue Then
        Else
            Me.m_MinValue = Me.m_MaxValue
            Me.m_MaxValue = temp
        End If

        m_ValueType = nParaType
        If m_ValueType Is GetType(Integer) Then
            Me.m_Editoer.DecimalPlaces = 0
            ' The arrow step is one twentieth of the range, rounded to a whole number. For
            ' example, 0..100 gives a step of 5, and 0..10 gives 0.5, which rounds to 0.
            Dim value As Integer = Convert.ToInt32((Me.m_MaxValue - Me.m_MinValue) / 20)
            ' A step of 0 would make the arrows do nothing, so the smallest step is 1.
            If value = 0 Then
                value = 1
            End If
            Me.m_Editoer.Increment = value

        ElseIf m_ValueType Is GetType(Single) Then
            Me.m_Editoer.DecimalPlaces = 3
            ' Fractional types keep the exact twentieth. For example, 0..1 gives a step of 0.05.
            Me.m_Editoer.Increment = (Me.m_MaxValue - Me.m_MinValue) / 20

        ElseIf m_ValueType Is GetType(Double) Then
            Me.m_Editoer.DecimalPlaces = 6
            Me.m_Editoer.Increment = (Me.m_MaxValue - Me.m_MinValue) / 20

        ElseIf m_ValueType Is GetType(Long) Then
            Me.m_Editoer.DecimalPlaces = 0
            Dim value As Integer = Convert.ToInt32((Me.m_MaxValue - Me.m_MinValue) / 20)
            If value = 0 Then
                value = 1
            End If
            Me.m_Editoer.Increment = value
        End If
        ' NumericUpDown moves the other bound when the two would cross. Because the minimum here
        ' is never above the maximum, the control always ends with exactly these bounds.
        Me.m_Editoer.Maximum = Me.m_MaxValue
        Me.m_Editoer.Minimum = Me.m_MinValue
    End Sub

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return System.Drawing.Design.UITypeEditorEditStyle.DropDown
    End Function

    ''' <summary>
    ''' Returns the value unchanged when no editor service is available. Any exception returns the
    ''' lower bound instead.
    ''' </summary>
    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Try
            Dim svc As System.Windows.Forms.Design.IWindowsFormsEditorService = DirectCast(provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)
            If svc Is Nothing Then
                Return value
            End If
            ' Setting a value outside Minimum..Maximum throws, which leads to the Catch and
            ' returns the lower bound.
            Me.m_Editoer.Value = Convert.ToDecimal(value.ToString())
            ' Blocks until the user closes the drop-down.
            svc.DropDownControl(Me.m_Editoer)
            ' The result is a Decimal rounded to the control's decimal places, whatever the
            ' parameter type is.
            Return Math.Round(Me.m_Editoer.Value, Me.m_Editoer.DecimalPlaces)

        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return Me.m_MinValue

        End Try
        Return MyBase.EditValue(context, provider, value)
    End Function

End Class

''' <summary>
''' Offers a fixed list of strings as a drop-down in the property grid. Typing text outside the list
''' is still allowed, because GetStandardValuesExclusive is not overridden.
''' </summary>
Public Class AiParametersEnumEditor
    Inherits StringConverter

    Private m_StandardValues As New List(Of String)
    Public Sub New(ByVal nStandardValues As List(Of String))
        MyBase.new()
        ' The caller's list is kept rather than copied, so later changes to that list appear the
        ' next time the drop-down opens.
        m_StandardValues = nStandardValues
    End Sub

    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        Return New System.ComponentModel.TypeConverter.StandardValuesCollection(m_StandardValues)
    End Function
End Class

''' <summary>
''' Converts parameter text to and from the numeric parameter type. Reversed bounds are swapped the
''' same way as in the editor.
''' </summary>
Public Class AiParametersConverter
    Inherits TypeConverter
    Dim m_MinValue As Decimal = 0.0
    Dim m_MaxValue As Decimal = 0.0
    Dim m_ValueType As Type = Nothing
    Public Sub New(ByVal nMinValue As Object, ByVal nMaxValue As Object, ByVal nParaType As Type)
        Me.m_MinValue = Convert.ToDecimal(nMinValue.ToString)
        Me.m_MaxValue = Convert.ToDecimal(nMaxValue.ToString)
        Dim temp As Decimal = Me.m_MinValue
        If Me.m_MinValue > Me.m_MaxValue Then
            Me.m_MinValue = Me.m_MaxValue
            Me.m_MaxValue = temp
        End If
        m_ValueType = nParaType
    End Sub
    ''' <summary>
    ''' Text and the numbers the range editor hands back (a Decimal) are accepted, as ConvertFrom
    ''' parses them through their text form.
    ''' </summary>
    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        If sourceType Is GetType(String) OrElse sourceType Is GetType(Decimal) OrElse sourceType Is GetType(Double) _
            OrElse sourceType Is GetType(Single) OrElse sourceType Is GetType(Integer) OrElse sourceType Is GetType(Long) Then
            Return True
        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function
    ''' <summary>
    ''' Parses the text according to the parameter type, using the current culture. Unparsable text,
    ''' or any other type, falls through to the base converter.
    ''' </summary>
    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        Dim isNumber As Boolean = False
        Dim intValue As Integer
        Dim [double] As Double
        If (Me.m_ValueType Is GetType(Integer)) Then
            isNumber = Integer.TryParse(value.ToString, intValue)
            If isNumber Then
                Return intValue
            End If
        ElseIf (Me.m_ValueType Is GetType(Single)) Then
            isNumber = Double.TryParse(value.ToString, [double])
            If isNumber Then
                Return [double]
            End If
        ElseIf (Me.m_ValueType Is GetType(Double)) Then
            isNumber = Double.TryParse(value.ToString, [double])
            If isNumber Then
                Return [double]
            End If
        ElseIf (Me.m_ValueType Is GetType(Long)) Then
            Dim longValue As Long
            isNumber = Long.TryParse(value.ToString, longValue)
            If isNumber Then
                Return longValue
            End If
        End If

        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    ''' <summary>
    ''' When the value cannot be parsed, this returns half the span (max - min) / 2. For example,
    ''' bounds 10..30 give 10. Any other destination type, including String, goes to the base
    ''' converter.
    ''' </summary>
    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        Dim isNumber As Boolean = False
        If (destinationType Is GetType(Integer)) Then
            Dim intValue As Integer = 0
            isNumber = Integer.TryParse(value.ToString, intValue)
            If isNumber Then
                Return intValue
            Else
                ' Convert.ToInt32 rounds half to even, so bounds 0..5 give 2.5, which becomes 2.
                Return Convert.ToInt32((Me.m_MaxValue - Me.m_MinValue) / 2)
            End If
        ElseIf (destinationType Is GetType(Single)) Then
            Dim singleValue As Single = 0.0
            isNumber = Single.TryParse(value.ToString, singleValue)
            If isNumber Then
                Return singleValue
            Else
                Return Convert.ToDouble((Me.m_MaxValue - Me.m_MinValue) / 2)
            End If

        ElseIf (destinationType Is GetType(Double)) Then
            Dim doubleValue As Double = 0.0
            isNumber = Double.TryParse(value.ToString, doubleValue)
            If isNumber Then
                Return doubleValue
            Else
                Return Convert.ToDouble((Me.m_MaxValue - Me.m_MinValue) / 2)
            End If

        ElseIf (destinationType Is GetType(Long)) Then
            Dim longValue As Long = 0
            isNumber = Long.TryParse(value.ToString, longValue)
            If isNumber Then
                Return longValue
            Else
                Return Convert.ToInt32((Me.m_MaxValue - Me.m_MinValue) / 2)
            End If
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function
    ''' <summary>
    ''' A value is valid when its decimal form lies within the bounds, inclusive. Text that cannot
    ''' be read as a Decimal is judged by the base converter.
    ''' </summary>
    Public Overrides Function IsValid(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object) As Boolean
        Try
            Dim valueCheck As Decimal = Convert.ToDecimal(value.ToString)
            Return valueCheck >= Me.m_MinValue AndAlso valueCheck <= Me.m_MaxValue

        Catch
        End Try
        Return MyBase.IsValid(context, value)
    End Function

End Class
''' <summary>
''' A collection of parameters that the property grid shows as one property per item, through
''' ICustomTypeDescriptor.
''' </summary>
Public Class AiOperatorParameters
    Inherits CollectionBase
    Implements ICustomTypeDescriptor


    Public Sub Add(ByVal Value As AiParameterProperty)
        List.Add(Value)
    End Sub

    ''' <summary>
    ''' Removes only the first parameter whose Name matches. If nothing matches, the list is left
    ''' unchanged.
    ''' </summary>
    Public Sub Remove(ByVal Name As String)
        Dim enumPwrCellList As IEnumerator = List.GetEnumerator()

        While enumPwrCellList.MoveNext
            Dim pwrCell As AiParameterProperty = CType(enumPwrCellList.Current, AiParameterProperty)
            If pwrCell.Name = Name Then
                List.Remove(pwrCell)

                ' Returning at once is required, because the enumerator cannot continue after the
                ' list has been changed.
                Return
            End If
        End While
    End Sub

    Public Default Property Item(ByVal index As Integer) As AiParameterProperty
        Get
            Return CType(List(index), AiParameterProperty)
        End Get
        Set(ByVal Value As AiParameterProperty)
            List(index) = Value
        End Set
    End Property

#Region "Implements ICustomTypeDescriptor "
    Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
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
    ''' <summary>
    ''' Builds one descriptor per parameter, in list order. An empty list gives a zero-length array
    ''' and so an empty collection.
    ''' </summary>
    Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Dim properties(Me.Count - 1) As PropertyDescriptor
        Dim i As Integer = 0
        Do While i < Me.Count
            Dim prop As AiParameterProperty = Me(i)
            properties(i) = New AiParameterPropertyDescriptor(prop, attributes)
            i = i + 1
        Loop
        Return New PropertyDescriptorCollection(properties)
    End Function

    ''' <summary>
    ''' Only the overload that takes attributes exposes the parameters. This one returns the
    ''' collection's own reflected properties.
    ''' </summary>
    Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return TypeDescriptor.GetProperties(Me, True)
    End Function

    ''' <summary>
    ''' Every descriptor is owned by this collection.
    ''' </summary>
    Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function
#End Region
End Class

End Namespace
