''' <summary>
''' Event data for a completed iteration, pairing the current generation with the generation limit
''' and the population it ran on. All three values are set once in the constructor and exposed
''' read-only, so a handler can report progress such as generation 25 of 100.
''' </summary>
Public Class OnIterationCompletedEventArgs
    Inherits EventArgs

#Region "Variables"
    Private _CurGeneration As Integer
    Private _MaxGeneration As Integer
    Private _Population As Population
#End Region

#Region "Constructor"

    Public Sub New(ByVal nCurGeneration As Integer, ByVal nMaxGeneration As Integer, ByVal nPopulation As Population)
        Me._CurGeneration = nCurGeneration
        Me._MaxGeneration = nMaxGeneration
        Me._Population = nPopulation
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property CurGeneration() As Integer
        Get
            Return _CurGeneration
        End Get
    End Property

    Public ReadOnly Property MaxGeneration() As Integer
        Get
            Return _MaxGeneration
        End Get
    End Property

    Public ReadOnly Property Population() As Population
        Get
            Return Me._Population
        End Get
    End Property

#End Region

End Class
