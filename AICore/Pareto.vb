''' <summary>
''' Compares antibodies by Pareto dominance over the objectives given at construction. Cost
''' objectives prefer lower values and the others prefer higher ones. CheckDominance returns 1 when
''' the first antibody is better somewhere and worse nowhere, -1 for the reverse, -2 when every
''' value ties, and 0 otherwise. For example, costs (1,5) against (2,5) give 1, and (1,6) against
''' (2,5) give 0. Rank compares each pair once and keeps, in input order, only the antibodies never
''' dominated; for exact ties it keeps only the later one. ObjectiveValues must have at least one
''' entry per objective.
''' </summary>
Public Class Pareto

    Private m_ObjectiveInfos As New List(Of ObjectiveInfo)

    Public Sub New(ByVal nObjectiveInfos As List(Of ObjectiveInfo))
        m_ObjectiveInfos = nObjectiveInfos
    End Sub

    Public Function CheckDominance(ByVal nAb1 As Antibody, ByVal nAb2 As Antibody) As Integer
        Dim Dominates As Integer = 0
        Dim DominatedBy As Integer = 0
        Dim Equivalent As Integer = 0

        For l As Integer = 0 To m_ObjectiveInfos.Count - 1
            If m_ObjectiveInfos(l).IsCostObjecitve = True Then
                If nAb1.ObjectiveValues(l) < nAb2.ObjectiveValues(l) Then
                    Dominates = 1
                ElseIf nAb1.ObjectiveValues(l) > nAb2.ObjectiveValues(l) Then
                    DominatedBy = 1
                Else
                    Equivalent = Equivalent + 1
                End If
            Else
                If nAb1.ObjectiveValues(l) > nAb2.ObjectiveValues(l) Then
                    Dominates = 1
                ElseIf nAb1.ObjectiveValues(l) < nAb2.ObjectiveValues(l) Then
                    DominatedBy = 1
                Else
                    Equivalent = Equivalent + 1
                End If
            End If
        Next

        If Equivalent = nAb1.ObjectiveValues.Count Then 'ab1=ab2
            Return -2
        ElseIf (Dominates = 1) And (DominatedBy = 0) Then 'ab1 dominates ab2
            Return 1
        ElseIf (Dominates = 0) And (DominatedBy = 1) Then 'ab2 dominates ab1
            Return -1
        Else
            Return 0 'ab1 has nothing to do with ab2
        End If
    End Function

    Public Function Rank(ByVal nAntibodies As List(Of Antibody)) As List(Of Antibody)
        Dim FrontAntibody As New List(Of Antibody)
        Dim iDominatedBy As New List(Of Integer)

        For j As Integer = 0 To nAntibodies.Count - 1
            iDominatedBy.Add(0)
        Next

        For i As Integer = 0 To nAntibodies.Count - 2
            Dim AntibodyA As Antibody = nAntibodies(i)
            For j As Integer = i + 1 To nAntibodies.Count - 1
                Dim AntibodyB As Antibody = nAntibodies(j)
                Select Case CheckDominance(AntibodyA, AntibodyB)
                    Case 1
                        iDominatedBy(j) = -1
                    Case -1
                        iDominatedBy(i) = -1
                    Case -2
                        iDominatedBy(i) = -1
                End Select
            Next
        Next

        For i As Integer = 0 To nAntibodies.Count - 1
            If iDominatedBy(i) = 0 Then
                FrontAntibody.Add(nAntibodies(i))
            End If
        Next

        Return FrontAntibody
    End Function
End Class
