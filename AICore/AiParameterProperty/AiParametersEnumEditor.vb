' Offers a fixed list of strings as the drop-down choices for a text parameter in a property grid.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Namespace AiParameterProperty
Public Class AiParametersEnumEditor
    Inherits StringConverter

    Private m_StandardValues As New List(Of String)
    Public Sub New(ByVal nStandardValues As List(Of String))
        MyBase.new()
        ' The caller's list is stored by reference, so later changes to it show up in the choices
        ' offered.
        m_StandardValues = nStandardValues
    End Sub

    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        ' Returning True makes the grid show a drop-down. Because exclusivity is not overridden,
        ' the user can still type other text.
        Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        Return New System.ComponentModel.TypeConverter.StandardValuesCollection(m_StandardValues)
    End Function
End Class
End Namespace
