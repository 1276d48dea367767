''' <summary>
''' IsCostObjecitve decides the comparison direction in Pareto.CheckDominance: True means lower
''' values are better.
''' </summary>
Public Class ObjectiveInfo
    Property Name() As String = ""

    ''' <summary>
    ''' Caption is the show message of objective
    ''' </summary>
    Property Caption() As String = ""

    Property Description() As String = ""

    ''' <summary>
    ''' the objectice value is cost or revise
    ''' </summary>
    Property IsCostObjecitve() As Boolean = True


    Property Weight() As Single = 1.0F

    Property MaxValue() As Double = 100.0F
    Property MinValue() As Double = 0.0F
End Class
