' Holds the algorithm settings for a custom step UI and caches the optimization problem taken from
' them. Assigning AlgorithmSettings stores the settings and then replaces the cached problem with
' the settings' SpatialOptimizationProblem. It clears the cache when the settings or their problem
' is Nothing, and it does this even when the same settings object is assigned again.
' SpatialOptimizationProblem exposes that cache read-only, and the constructor only runs
' InitializeComponent.
Partial Public Class AiCustomStepUI

    ''' <summary>
    ''' affect ga or abc,but do not affect aistepinfo,if set a new algorithmsettings,it will reset problem
    ''' </summary>
    Public Overridable Property AlgorithmSettings() As AiAlgorithmSettings
        Get
            Return m_Settings
        End Get
        Set(ByVal value As AiAlgorithmSettings)
            If Not (m_Settings IsNot Nothing AndAlso m_Settings Is value) Then
                m_Settings = value
            End If
            If value Is Nothing OrElse value.SpatialOptimizationProblem Is Nothing Then
                m_Problem = Nothing
            Else
                m_Problem = value.SpatialOptimizationProblem
            End If
        End Set
    End Property

    Public ReadOnly Property SpatialOptimizationProblem() As IOptimizationProblem
        Get
            Return m_Problem
        End Get
    End Property
    Private m_Settings As AiAlgorithmSettings = Nothing
    Private m_Problem As IOptimizationProblem = Nothing


    Public Sub New()
        Me.InitializeComponent()
    End Sub

End Class
