' An antibody whose genes are a list of Single, mirroring DoubleAntibody's operations over m_Data.
' Unlike that class, SetGene never grows the list: a position outside it shows a message box and
' returns False. GetGene returns Nothing out of range, and Clone copies both the genes and the
' objective values into new lists.
Namespace Antibodies
<Serializable()> _
Public Class FloatAntibody : Inherits Antibody
    Public Overrides Property Genes() As Object
        Get
            Return m_Data
        End Get
        Set(value As Object)
            ' CType needs an actual List(Of Single), and the reference is stored without copying.
            m_Data = CType(value, List(Of Single))
        End Set
    End Property

    Public Overrides ReadOnly Property AntibodyLength As Long
        Get
            Return m_Data.Count
        End Get
    End Property

    Private m_Data As New List(Of Single)

    Public Sub New()
    End Sub

    Public Overrides Sub ClearGene()
        m_Data.Clear()
    End Sub

    Public Overrides Function Clone() As Antibody
        Dim ab As FloatAntibody
        ab = New FloatAntibody
        ab.Affinity = Affinity
        ab.ObjectiveValues = New List(Of Double)(ObjectiveValues)
        ab.Generation = Generation
        ab.Concentration = Concentration

        ' The genes are copied so the clone and the original do not share one list.
        Dim lData As New List(Of Single)(CType(Genes, List(Of Single)))
        ab.Genes = lData

        Return ab
    End Function

    Public Overrides Function AddGene(ByVal nGeneValue As Object) As Boolean
        Try
            ' DirectCast needs exactly a boxed Single. A boxed Double fails the cast, so the
            ' method returns False.
            Dim value As Single = DirectCast(nGeneValue, Single)
            m_Data.Add(value)
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Overrides Function SetGene(ByVal nGeneValue As Object, ByVal nPos As Integer) As Boolean
        Try
            Dim value As Single = DirectCast(nGeneValue, Single)
            ' Only existing positions, 0 to Count - 1, can be set here; there is no padding as in
            ' DoubleAntibody.
            If nPos <= -1 OrElse nPos >= m_Data.Count Then
                MessageBox.Show("OK")
                Return False
            End If

            m_Data(nPos) = value
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Overrides Function GetGene(ByVal nPos As Integer) As Object
        Try
            If nPos <= -1 OrElse nPos >= m_Data.Count Then
                Return Nothing
            End If
            Return m_Data(nPos)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists the genes in one message box, each value followed by "-".
    ''' </summary>
    Public Overrides Sub Print()
        Dim strPrint As String = ""
        For i As Integer = 0 To m_Data.Count - 1
            strPrint += m_Data(i).ToString & "-"
        Next
        MessageBox.Show(strPrint)
    End Sub
End Class
End Namespace
