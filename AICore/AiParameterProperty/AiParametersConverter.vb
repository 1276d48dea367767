' Converts property-grid values for a numeric parameter that has an inclusive minimum and maximum
' and a numeric target type. The constructor fixes the bounds and the type. ConvertFrom parses
' incoming values to the target type, and ConvertTo parses them for display types. IsValid checks
' a value against the bounds. Text parsing goes through each value's ToString and TryParse, using
' the current culture.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Namespace AiParameterProperty
Public Class AiParametersConverter
    Inherits TypeConverter
    ''' <summary>
    ''' Once the constructor has run, m_MinValue is never greater than m_MaxValue.
    ''' </summary>
    Dim m_MinValue As Decimal = 0.0
    Dim m_MaxValue As Decimal = 0.0
    Dim m_ValueType As Type = Nothing
    Public Sub New(ByVal nMinValue As Object, ByVal nMaxValue As Object, ByVal nParaType As Type)
        ' The bounds may be any object whose text form parses as a Decimal; anything else throws
        ' here. A reversed pair is swapped, so (10, 2) ends up as minimum 2 and maximum 10.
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
    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        Dim isNumber As Boolean = False
        Dim intValue As Integer
        Dim doubleValue As Double
        ' Only Integer, Single, Double and Long targets are parsed here, and ConvertFrom does not
        ' check the range; that is left to IsValid.
        If (Me.m_ValueType Is GetType(Integer)) Then
            isNumber = Integer.TryParse(value.ToString, intValue)
            If isNumber Then
                Return intValue
            End If
        ElseIf (Me.m_ValueType Is GetType(Single)) Then
            isNumber = Double.TryParse(value.ToString, doubleValue)
            If isNumber Then
                Return doubleValue
            End If
        ElseIf (Me.m_ValueType Is GetType(Double)) Then
            isNumber = Double.TryParse(value.ToString, doubleValue)
            If isNumber Then
                Return doubleValue
            End If
        ElseIf (Me.m_ValueType Is GetType(Long)) Then
            Dim longValue As Long
            isNumber = Long.TryParse(value.ToString, longValue)
            If isNumber Then
                Return longValue
            End If
        End If

        ' Text that does not parse, or a target type not handled above, goes to the base
        ' converter, which throws NotSupportedException for values it cannot convert.
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        Dim isNumber As Boolean = False
        If (destinationType Is GetType(Integer)) Then
            Dim intValue As Integer = 0
            isNumber = Integer.TryParse(value.ToString, intValue)
            If isNumber Then
                Return intValue
            Else
                ' If the value does not parse, the result is half the width of the range, not a
                ' value taken from the input. For 0 to 9 that is 4.5, which Convert.ToInt32 rounds
                ' to even, giving 4.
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
                ' For 2 to 10 the fallback is (10 - 2) / 2 = 4.0.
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
            ' Any other destination type, including String, is handled by the base converter.
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function
    Public Overrides Function IsValid(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object) As Boolean
        Try
            ' Both bounds are inclusive: with 2 to 10, "10" is valid and "11" is not. A Nothing
            ' value or text that is not numeric throws here, the error is swallowed, and the
            ' decision falls to the base IsValid.
            Dim valueCheck As Decimal = Convert.ToDecimal(value.ToString)
            Return valueCheck >= Me.m_MinValue AndAlso valueCheck <= Me.m_MaxValue

        Catch
        End Try
        Return MyBase.IsValid(context, value)
    End Function

End Class
End Namespace
