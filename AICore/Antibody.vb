''' <summary>
''' Base for an antibody: derived classes store, copy and print the genes, while this class keeps
''' the scores every kind shares, namely affinity, concentration, creation generation and a list of
''' objective values. The objective list grows with zeros on demand through SetObjectiveValue and
''' GetObjectiveValue. AntibodyCompare sorts antibodies highest first, either by affinity or by one
''' chosen objective.
''' </summary>
<Serializable()> _
Public MustInherit Class Antibody

  Public MustOverride ReadOnly Property AntibodyLength() As Long
  Public MustOverride Property Genes() As Object
  Public MustOverride Sub ClearGene()
  Public MustOverride Function AddGene(ByVal nGeneValue As Object) As Boolean
  Public MustOverride Function SetGene(ByVal nGeneValue As Object, ByVal nPos As Integer) As Boolean
  Public MustOverride Function GetGene(ByVal nPos As Integer) As Object
  Public MustOverride Function Clone() As Core.Antibody
  Public MustOverride Sub Print()

  Public Property Affinity() As Double
    Get
      Return m_Affinity
    End Get
    Set(ByVal Value As Double)
      m_Affinity = Value
    End Set
  End Property
  Public Property Concentration() As Double
    Get
      Return m_Concentration
    End Get
    Set(ByVal Value As Double)
      m_Concentration = Value
    End Set
  End Property
  Public Property Generation() As Integer
    Get
      Return m_Generation
    End Get
    Set(ByVal Value As Integer)
      m_Generation = Value
    End Set
  End Property

  Public Property ObjectiveValues() As System.Collections.Generic.List(Of Double)
    Get
      Return m_ObjectiveValues
    End Get
    Set(ByVal Value As System.Collections.Generic.List(Of Double))
      m_ObjectiveValues = Value
    End Set
  End Property

  'Set the value of an objective value
  Public Sub SetObjectiveValue(ByVal nPos As Integer, ByVal nObjectiveValue As Double)
    ' Pads with zeros so that nPos becomes valid; e.g. with 2 values and nPos 4 the loop runs i =
    ' 0 to 2, adds 3 zeros and reaches Count 5.
    If nPos > m_ObjectiveValues.Count - 1 Then
      For i = 0 To nPos - m_ObjectiveValues.Count
        m_ObjectiveValues.Add(0)
      Next
    End If
    m_ObjectiveValues(nPos) = nObjectiveValue
  End Sub

  'Get the value of an objective value
  Public Function GetObjectiveValue(ByVal nPos As Integer) As Double
    ' Reading past the end pads the list too, so a read can raise Count and then returns 0.
    If nPos > m_ObjectiveValues.Count - 1 Then
      For i = 0 To nPos - m_ObjectiveValues.Count
        m_ObjectiveValues.Add(0)
      Next
    End If
    Return m_ObjectiveValues(nPos)
  End Function

  Public Function IsEqual(ByVal ab As Antibody) As Boolean
    Try
      For i = 0 To ObjectiveValues.Count - 1
        ' Values within 0.01 count as equal. Only this antibody's count is walked, so extra values
        ' in ab are ignored, and fewer values in ab throw and return False.
        If Math.Abs(ObjectiveValues(i) - ab.ObjectiveValues(i)) > 0.01 Then Return False
      Next
      Return True
    Catch
      Return False
    End Try
  End Function

  Protected m_ObjectiveValues As New Generic.List(Of Double)
  Protected m_Affinity As Double = 0 'The affinity of the antibody with the antigen.
  Protected m_Generation As Integer = 0  'The antibody generation at which the antibody is generated
  Protected m_Concentration As Double = 0  'The antibody concentration
End Class

Public Class AntibodyCompare : Implements System.Collections.Generic.IComparer(Of Antibody)
  ''' <summary>
  ''' -1 compares by affinity; any other index compares that objective.
  ''' </summary>
  Private m_ObjectiveIndex As Integer = -1
  Public Sub New()
  End Sub
  Public Sub New(ByVal nObjectIndex As Integer)
    m_ObjectiveIndex = nObjectIndex
  End Sub

  Public Function Compare(ByVal ab1 As Antibody, ByVal ab2 As Antibody) As Integer Implements System.Collections.Generic.IComparer(Of Antibody).Compare
    If m_ObjectiveIndex > -1 Then
      Return CompareAb(ab1, ab2, m_ObjectiveIndex)
    Else
      ' The higher affinity comes first, so List.Sort with this comparer yields descending order.
      If ab1.Affinity > ab2.Affinity Then
        Return -1
      ElseIf ab1.Affinity = ab2.Affinity Then
        Return 0
      Else
        Return 1
      End If
    End If

  End Function
  Private Function CompareAb(ByVal ab1 As Antibody, ByVal ab2 As Antibody, ByVal nObjectIndex As Integer) As Integer
    Try
      ' Lists of different length, or an index past the end, make the pair compare equal instead
      ' of failing.
      If ab1.ObjectiveValues.Count <> ab2.ObjectiveValues.Count OrElse nObjectIndex >= ab1.ObjectiveValues.Count Then Return 0
      If ab1.ObjectiveValues(nObjectIndex) > ab2.ObjectiveValues(nObjectIndex) Then
        Return -1
      ElseIf ab1.ObjectiveValues(nObjectIndex) = ab2.ObjectiveValues(nObjectIndex) Then
        Return 0
      Else
        Return 1
      End If
    Catch
      Return 0
    End Try
  End Function
End Class
