' An abstract base for an evolving population; subclasses supply the size, the generation
' counters, initialization, statistics and updating. Assigning ProblemInfo rebuilds one
' DataStatisticResult per objective, named after that objective. NextGeneration runs OperateSteps
' in list order, passing each step this population. It stops with False at the first failing step
' without calling UpdatePopulation. StatisticSingleObjectiveValues accumulates the maximum,
' minimum, sum, count and mean of each objective over a list of antibodies.
Imports System.ComponentModel

Public MustInherit Class Population
    Protected m_ProblemInfo As IOptimizationProblem = Nothing
    Protected m_OperateSteps As New List(Of AiStepInfo)
    Protected m_ObjectivesStatistic As New List(Of DataStatisticResult)
    Protected m_fitnessStatistic As New DataStatisticResult("Fitness")

    Protected Sub New()

    End Sub

    Public MustOverride Property PopID() As Integer

    Public MustOverride Property PopulationSize() As Integer

    Public MustOverride ReadOnly Property MaxGeneration() As Integer

    Public MustOverride ReadOnly Property CurGeneration() As Integer

    Public MustOverride Function InitialPopulation() As Boolean

    Property OperateSteps() As List(Of AiStepInfo)
        Get
            Return m_OperateSteps
        End Get
        Set(ByVal value As List(Of AiStepInfo))
            m_OperateSteps = value
        End Set
    End Property

    Public Property ProblemInfo() As IOptimizationProblem
        Get
            Return m_ProblemInfo
        End Get
        Set(ByVal Value As IOptimizationProblem)
            m_ProblemInfo = Value
            ' Assigning Nothing leaves the previous objective statistics in place.
            If m_ProblemInfo Is Nothing Then Return
            m_ObjectivesStatistic.Clear()
            For i As Integer = 0 To m_ProblemInfo.Objectives.Count - 1
                Dim statistic As New DataStatisticResult(m_ProblemInfo.Objectives(i).Name)
                m_ObjectivesStatistic.Add(statistic)
            Next
        End Set
    End Property

    Public ReadOnly Property ObjectiveStatistic() As List(Of DataStatisticResult)
        Get
            Return m_ObjectivesStatistic
        End Get
    End Property

    Public ReadOnly Property FitnessStatistic() As DataStatisticResult
        Get
            Return m_fitnessStatistic
        End Get
    End Property

    Public MustOverride Sub StatisticObjectiveValues()
    Public MustOverride Sub UpdatePopulation()

    ''' <summary>
    ''' UpdatePopulation runs only after every step has succeeded, so a failed generation leaves the
    ''' population un-updated.
    ''' </summary>
    Public Function NextGeneration() As Boolean
        For i As Integer = 0 To m_OperateSteps.Count - 1
            Dim stepInfo As AiStepInfo = m_OperateSteps(i)
            Dim strErr As String = ""
            ' Each step's error text is thrown away; the caller sees only False.
            If stepInfo.Execute(Me, strErr) <> True Then
                Return False
            End If
        Next
        UpdatePopulation()
        Return True
    End Function

    ''' <summary>
    ''' 统计单目标的数据
    ''' </summary>
    Public Sub StatisticSingleObjectiveValues(ByVal nPop As List(Of Antibody), ByRef nObjectivesStatistic As List(Of DataStatisticResult), ByVal nClearPreResult As Boolean)
        ' Any exception is swallowed, for example an antibody with too few objective values. In
        ' that case the statistics are left partly updated.
        Try
            ' A null or empty population returns at once and changes nothing.
            If Not (nPop IsNot Nothing AndAlso nPop.Count >= 1) Then Return
            ' A null list, or one whose length differs from this population's statistics, is
            ' replaced by a new list sized from m_ProblemInfo, so ProblemInfo must be set. The new
            ' list goes back to the caller through ByRef, and clearing is forced.
            If Not (nObjectivesStatistic IsNot Nothing AndAlso nObjectivesStatistic.Count = m_ObjectivesStatistic.Count) Then
                nObjectivesStatistic = New List(Of DataStatisticResult)
                Dim k As Integer
                For k = 0 To m_ProblemInfo.Objectives.Count - 1
                    Dim statistic As New DataStatisticResult(m_ProblemInfo.Objectives(k).Name)
                    nObjectivesStatistic.Add(statistic)
                Next
                nClearPreResult = True
            End If

            Dim ab As Antibody
            Dim iStart As Integer = 0
            ab = nPop(0)
            ' When clearing, the first antibody seeds every total and the loop starts at 1.
            ' Otherwise all antibodies are added to the earlier totals: a sum of 10 over a count
            ' of 2, plus the values 4 and 6, gives a sum of 20, a count of 4 and a mean of 5.
            If nClearPreResult = True Then
                iStart = 1
                For k As Integer = 0 To nObjectivesStatistic.Count - 1
                    nObjectivesStatistic(k).Maximum = ab.ObjectiveValues.Item(k)
                    nObjectivesStatistic(k).Minimum = ab.ObjectiveValues.Item(k)
                    nObjectivesStatistic(k).Sum = ab.ObjectiveValues.Item(k)
                    nObjectivesStatistic(k).Count = 1
                Next
            End If

            For j As Integer = iStart To nPop.Count - 1
                ab = nPop(j)
                For k As Integer = 0 To nObjectivesStatistic.Count - 1
                    Dim value As Double = ab.ObjectiveValues.Item(k)

                    If nObjectivesStatistic.Item(k).Maximum < value Then
                        nObjectivesStatistic.Item(k).Maximum = value
                    End If

                    If nObjectivesStatistic.Item(k).Minimum > value Then
                        nObjectivesStatistic.Item(k).Minimum = value
                    End If

                    nObjectivesStatistic.Item(k).Sum = nObjectivesStatistic.Item(k).Sum + ab.ObjectiveValues.Item(k)
                    nObjectivesStatistic.Item(k).Count += 1
                Next

            Next

            'Mean = sum/count

            For k As Integer = 0 To nObjectivesStatistic.Count - 1
                ' Mean is recomputed over everything accumulated so far, not just the current
                ' population.
                nObjectivesStatistic(k).Mean = nObjectivesStatistic(k).Sum / nObjectivesStatistic(k).Count
            Next

        Catch
        End Try


    End Sub
End Class
