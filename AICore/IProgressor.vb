''' <summary>
''' progress show object
''' </summary>
''' <remarks></remarks>
Public Interface IProgressor

    ''' <summary>
    ''' Text shown alongside the progress value.
    ''' </summary>
    Property Message() As String
    Sub Hide()
    Sub Show()

    ''' <summary>
    ''' The value is meant to lie between MinValue and MaxValue.
    ''' </summary>
    Sub SetValue(nValue As Integer)
    Property MaxValue() As Integer
    Property MinValue() As Integer
    Sub Reset()

End Interface
