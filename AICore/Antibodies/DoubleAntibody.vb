' An antibody whose genes are a list of Double, implementing the Antibody gene operations over
' m_Data. The Genes getter hands out the list itself, while Clone copies both the genes and the
' objective values into new lists. SetGene grows the list for positions past the end, and GetGene
' returns Nothing for out-of-range positions.
Namespace Antibodies
<Serializable()> _
Public Class DoubleAntibody : Inherits Antibody
    Public Overrides Property Genes() As Object
        Get
            Return m_Data
        End Get
        Set(value As Object)
            ' CType needs an actual List(Of Double), and any other type throws. The list reference
            ' is stored as given, not copied.
            m_Data = CType(value, List(Of Double))
        End Set
    End Property

    Public Overrides ReadOnly Property AntibodyLength As Long
        Get
            Return m_Data.Count
        End Get
    End Property

    Private m_Data As New List(Of Double)

    Public Sub New()
    End Sub

    Public Overrides Sub ClearGene()
        m_Data.Clear()
    End Sub

    Public Overrides Function Clone() As Antibody
        Dim ab As DoubleAntibody
        ab = New DoubleAntibody
        ab.Affinity = Affinity
        ab.ObjectiveValues = New List(Of Double)(ObjectiveValues)
        ab.Generation = Generation
        ab.Concentration = Concentration

        ' The genes are copied so the clone and the original do not share one list.
        Dim lData As New List(Of Double)(CType(Genes, List(Of Double)))
        ab.Genes = lData

        Return ab
    End Function

    Public Overrides Function AddGene(ByVal nGeneValue As Object) As Boolean
        Try
            ' DirectCast on a boxed value needs exactly a Double. A boxed Integer or Single fails
            ' the cast, so the method returns False and adds nothing.
            Dim value As Double = DirectCast(nGeneValue, Double)
            m_Data.Add(value)
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Overrides Function SetGene(ByVal nGeneValue As Object, ByVal nPos As Integer) As Boolean
        Try
            Dim value As Double = DirectCast(nGeneValue, Double)
            ' A negative position returns False. A position past the end pads with zeros first;
            ' for example, with Count 3 and nPos 5, i runs 2, 1, 0, which adds three zeros to
            ' reach Count 6, and then index 5 is set, leaving 3 and 4 at 0.
            If nPos <= -1 OrElse nPos >= m_Data.Count Then
                If nPos >= m_Data.Count Then
                    Dim i As Integer = nPos - m_Data.Count
                    While i > -1
                        m_Data.Add(0)
                        i -= 1
                    End While
                    m_Data(nPos) = value
                    Return True
                Else
                    Return False
                End If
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
    ''' Shows every gene in one message box, each followed by "-", so an empty antibody shows an
    ''' empty message.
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
