Namespace Antibodies
''' <summary>
''' Genes are stored as bytes, so each gene holds a value from 0 to 255.
''' </summary>
<Serializable()> _
Public Class IntAntibody
    Inherits Antibody
    ''' <summary>
    ''' The setter assigns into a List(Of Byte) field, so a value of any other type fails with a
    ''' cast error. The list is kept by reference.
    ''' </summary>
    Public Overrides Property Genes() As Object
        Get
            Return m_Data
        End Get
        Set(ByVal value As Object)
            m_Data = value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Clear current genes
    ''' </summary>
    Public Overrides Sub ClearGene()
        m_Data.Clear()
    End Sub
    ''' <summary>
    ''' Objective values and genes are copied into new lists, so changing the clone leaves this
    ''' antibody unchanged.
    ''' </summary>
    Public Overrides Function Clone() As Antibody
        Dim res As New IntAntibody
        res.Affinity = Me.Affinity
        res.ObjectiveValues = New List(Of Double)(Me.ObjectiveValues)
        res.Generation = Me.Generation
        res.Concentration = Me.Concentration
        Dim genes As List(Of Byte) = New List(Of Byte)(CType(Me.Genes, List(Of Byte)))
        res.Genes = genes
        Return res
    End Function
    ''' <summary>
    ''' Add one gene to the antibody
    ''' </summary>
    ''' <param name="nGeneValue">value of the gene</param>
    ''' <returns>True or false</returns>
    Public Overrides Function AddGene(ByVal nGeneValue As Object) As Boolean
        Try
            ' DirectCast needs a boxed Byte. A boxed Integer, even 5, fails and returns False.
            Dim tmpValue As Byte = DirectCast(nGeneValue, Byte)
            m_Data.Add(tmpValue)
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Set gene value on specify position
    ''' </summary>
    Public Overrides Function SetGene(ByVal nGeneValue As Object, ByVal nPos As Integer) As Boolean
        Try
            Dim tmpValue As Byte = DirectCast(nGeneValue, Byte)
            ' A position outside 0..Count-1 returns False and leaves the genes unchanged.
            If nPos <= -1 OrElse nPos >= m_Data.Count Then
                Windows.Forms.MessageBox.Show("OK")
                Return False
            End If
            m_Data(nPos) = tmpValue
            Return True

        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Get gene value by specify.
    ''' </summary>
    Public Overrides Function GetGene(ByVal nPos As Integer) As Object
        Try
            ' A position out of range gives Nothing instead of throwing.
            If nPos <= -1 OrElse nPos >= m_Data.Count Then
                Return Nothing
            End If
            Return m_Data(nPos)
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Print all genes
    ''' </summary>
    Public Overrides Sub Print()
        ' Genes 1, 2, 3 are shown as "1-2-3-", with a trailing dash.
        Dim antigenString As String = ""
        For i As Integer = 0 To Me.m_Data.Count - 1
            antigenString = antigenString & Me.m_Data(i).ToString & "-"
        Next
        Windows.Forms.MessageBox.Show(antigenString)
    End Sub
    ''' <summary>
    ''' Length of the antibody or number of genes.
    ''' </summary>
    Public Overrides ReadOnly Property AntibodyLength() As Long
        Get
            Return Me.m_Data.Count
        End Get
    End Property
    ''' <summary>
    ''' All genes of the antibody.
    ''' </summary>
    Private m_Data As New List(Of Byte)

End Class
End Namespace
