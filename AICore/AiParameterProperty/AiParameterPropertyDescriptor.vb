' Presents one AiParameterProperty to a property grid as a PropertyDescriptor: name, description,
' category and read-only flag come from the wrapped object, and reads and writes go straight to
' its Value, ignoring the component argument. Converter and GetEditor choose by DomainType. For
' enumDomainEnumeration the first two Domains entries are converted to the value type and used as
' minimum and maximum, giving a range converter and a value editor. For enumDomainExtent the whole
' Domains list is given to an enum converter while the editor stays the default. Values are never
' reset or serialized.
Imports System.ComponentModel

Namespace AiParameterProperty
    Friend Class AiParameterPropertyDescriptor
        Inherits PropertyDescriptor
        ''' <summary>
        ''' The wrapped object itself; SetValue changes it directly, so every holder of that object
        ''' sees the new value.
        ''' </summary>
        Private m_Property As AiParameterProperty

        Public Sub New(ByRef myProperty As AiParameterProperty, ByVal attrs As Attribute())
            MyBase.New(myProperty.Name, attrs)
            m_Property = myProperty
        End Sub

#Region "PropertyDescriptor specific"

        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                ' No component type is reported; GetValue and SetValue do not use the component.
                Return Nothing
            End Get
        End Property

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return m_Property.Value
        End Function

        Public Overrides ReadOnly Property Description As System.String
            Get
                Return m_Property.Description
            End Get
        End Property

        Public Overrides ReadOnly Property Category As System.String
            Get
                Return m_Property.Catagroy
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As System.String
            Get
                Return m_Property.Name
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return m_Property.ReadOnly
            End Get
        End Property

        Public Overrides Sub ResetValue(component As Object)
        End Sub

        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            ' We don't persist properties, so always return false.
            Return False
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            m_Property.Value = value
        End Sub

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                ' Taken from the runtime type of the current value, so Value must be non-Nothing
                ' when this is read; an Integer value gives Int32.
                Return m_Property.Value.GetType
            End Get
        End Property

#End Region

#Region "IAQProperty specific"

        Public Overrides ReadOnly Property Converter() As TypeConverter
            Get
                Dim nConverter As TypeConverter = MyBase.Converter
                ' Example: an int parameter with Domains {"1","10"} gives bounds 1 and 10 and an
                ' AiParametersConverter for Integer.
                Select Case m_Property.DomainType
                    Case enumParasDomain.enumDomainEnumeration
                        Dim nParasType As Type = Nothing
                        Dim minValue As Object = Nothing
                        Dim maxValue As Object = Nothing
                        ' At least two entries are needed; only the first two are read, as minimum
                        ' then maximum.
                        Dim ndomains As List(Of String) = m_Property.Domains
                        Select Case m_Property.ParametersValueType
                            Case AI.Core.ParameterType.enumInt
                                nParasType = GetType(Integer)
                                minValue = System.Convert.ToInt32(ndomains(0))
                                maxValue = System.Convert.ToInt32(ndomains(1))
                            Case AI.Core.ParameterType.enumFloat
                                nParasType = GetType(Single)
                                ' For float the bounds become Decimal while the type is Single, so
                                ' {"0.1","0.9"} gives 0.1D and 0.9D; the string conversion uses
                                ' the current culture.
                                minValue = System.Convert.ToDecimal(ndomains(0))
                                maxValue = System.Convert.ToDecimal(ndomains(1))
                            Case AI.Core.ParameterType.enumDouble
                                nParasType = GetType(Double)
                                minValue = System.Convert.ToDouble(ndomains(0))
                                maxValue = System.Convert.ToDouble(ndomains(1))
                            ' String, object and any other value type fall back to Double bounds,
                            ' so their first two domain entries must be numeric text.
                            Case Else
                                nParasType = GetType(Double)
                                minValue = System.Convert.ToDouble(ndomains(0))
                                maxValue = System.Convert.ToDouble(ndomains(1))
                        End Select
                        nConverter = New AiParametersConverter(minValue, maxValue, nParasType)
                    Case enumParasDomain.enumDomainExtent
                        ' The whole list is passed, not just two entries.
                        nConverter = New AiParametersEnumEditor(m_Property.Domains)
                End Select
                Return nConverter
            End Get
        End Property

        Public Overrides Function GetEditor(ByVal editorBaseType As [Type]) As Object
            ' Only enumDomainEnumeration gets a custom editor, built from the same bounds as in
            ' Converter; every other domain type uses the base editor.
            Select Case m_Property.DomainType
                Case enumParasDomain.enumDomainNone
                    Return MyBase.GetEditor(editorBaseType)
                Case enumParasDomain.enumDomainEnumeration
                    Dim nParasType As Type = Nothing
                    Dim minValue As Object = Nothing
                    Dim maxValue As Object = Nothing
                    Dim ndomains As List(Of String) = m_Property.Domains
                    Select Case m_Property.ParametersValueType
                        Case AI.Core.ParameterType.enumInt
                            nParasType = GetType(Integer)
                            minValue = System.Convert.ToInt32(ndomains(0))
                            maxValue = System.Convert.ToInt32(ndomains(1))
                        Case AI.Core.ParameterType.enumFloat
                            nParasType = GetType(Single)
                            minValue = System.Convert.ToDecimal(ndomains(0))
                            maxValue = System.Convert.ToDecimal(ndomains(1))
                        Case AI.Core.ParameterType.enumDouble
                            nParasType = GetType(Double)
                            minValue = System.Convert.ToDouble(ndomains(0))
                            maxValue = System.Convert.ToDouble(ndomains(1))
                        Case Else
                            nParasType = GetType(Double)
                            minValue = System.Convert.ToDouble(ndomains(0))
                            maxValue = System.Convert.ToDouble(ndomains(1))
                    End Select

                    Return New AiParametersValueEditor(minValue, maxValue, nParasType)
                Case enumParasDomain.enumDomainExtent
                    Return MyBase.GetEditor(editorBaseType)
                Case Else
                    Return MyBase.GetEditor(editorBaseType)
            End Select

        End Function

#End Region
    End Class
End Namespace
