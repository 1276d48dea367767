' Edits a numeric parameter through a NumericUpDown that drops down from the property grid and is
' limited to a fixed inclusive range. The constructor normalizes the bounds and sets the control's
' step size and decimal places from the value type. EditValue loads the current value into that
' one shared control, waits until the drop-down closes, and returns the result as a Decimal.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Namespace AiParameterProperty
Public Class AiParametersValueEditor
    Inherits UITypeEditor

    Dim m_MinValue As Decimal = 0.0
    Dim m_MaxValue As Decimal = 0.0
    Dim m_ValueType As Type = Nothing
    ''' <summary>
    ''' A single control instance is reused for every edit this editor performs.
    ''' </summary>
    Private m_Editor As New NumericUpDown()
    Public Sub New(ByVal nMinValue As Object, ByVal nMaxValue As Object, ByVal nParaType As Type)
        Me.m_MinValue = Convert.ToDecimal(nMinValue.ToString)
        Me.m_MaxValue = Convert.ToDecimal(nMaxValue.ToString)
        Dim temp As Decimal = Me.m_MinValue
        ' Reversed bounds are swapped so that minimum is never greater than maximum.
        If Me.m_MinValue <= Me.m_MaxValue Then
        Else
            Me.m_MinValue = Me.m_MaxValue
            Me.m_MaxValue = temp
        End If

        m_ValueType = nParaType
        If m_ValueType Is GetType(Integer) Then
            Me.m_Editor.DecimalPlaces = 0
            ' The step is one twentieth of the range, and never less than 1 for whole-number
            ' types. For 0 to 100 it is 5. For 0 to 10, 0.5 rounds to even, giving 0, which is
            ' then raised to 1.
            Dim value As Integer = Convert.ToInt32((Me.m_MaxValue - Me.m_MinValue) / 20)
            If value = 0 Then
                value = 1
            End If
            Me.m_Editor.Increment = value

        ElseIf m_ValueType Is GetType(Single) Then
            Me.m_Editor.DecimalPlaces = 3
            ' Fractional types keep the exact step, so 0 to 1 gives 0.05.
            Me.m_Editor.Increment = (Me.m_MaxValue - Me.m_MinValue) / 20

        ElseIf m_ValueType Is GetType(Double) Then
            Me.m_Editor.DecimalPlaces = 6
            Me.m_Editor.Increment = (Me.m_MaxValue - Me.m_MinValue) / 20

        ElseIf m_ValueType Is GetType(Long) Then
            Me.m_Editor.DecimalPlaces = 0
            Dim value As Integer = Convert.ToInt32((Me.m_MaxValue - Me.m_MinValue) / 20)
            If value = 0 Then
                value = 1
            End If
            Me.m_Editor.Increment = value
        End If
        Me.m_Editor.Maximum = Me.m_MaxValue
        Me.m_Editor.Minimum = Me.m_MinValue
    End Sub

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return System.Drawing.Design.UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Try
            Dim svc As System.Windows.Forms.Design.IWindowsFormsEditorService = DirectCast(provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)
            If svc Is Nothing Then
                Return value
            End If
            ' If the current value lies outside Minimum and Maximum, or is not numeric, this
            ' throws, and the catch returns the lower bound instead.
            Me.m_Editor.Value = Convert.ToDecimal(value.ToString())
            ' The call blocks until the user closes the drop-down.
            svc.DropDownControl(Me.m_Editor)
            ' The result is rounded to the control's decimal places and returned as a Decimal, not
            ' as the parameter's own numeric type.
            Return Math.Round(Me.m_Editor.Value, Me.m_Editor.DecimalPlaces)

        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return Me.m_MinValue

        End Try
        Return MyBase.EditValue(context, provider, value)
    End Function

End Class
End Namespace
