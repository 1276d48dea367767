''' <summary>
''' Event data that passes the algorithm settings and the current population to a handler so it can
''' adjust parameters. The population is fixed at construction, while Settings can be reassigned,
''' and later reads of Settings return the new object.
''' </summary>
Public Class OnModifyParametersArgs
    Inherits EventArgs

#Region "Variables"
    Private _Settings As AI.Core.AiAlgorithmSettings
    Private _Population As AI.Core.Population
#End Region

#Region "Constructor"

    Public Sub New(ByVal nSettings As AI.Core.AiAlgorithmSettings, ByVal nPop As Population)
        Me._Settings = nSettings
        Me._Population = nPop
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Population() As Population
        Get
            Return Me._Population
        End Get
    End Property
    Public Property Settings() As AiAlgorithmSettings
        Get
            Return Me._Settings
        End Get
        Set(ByVal value As AiAlgorithmSettings)
            Me._Settings = value
        End Set
    End Property

#End Region

End Class
