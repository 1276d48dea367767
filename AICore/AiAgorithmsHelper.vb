' Supplies random numbers from one generator per instance and turns an XML element into indented
' text. The constructor reseeds the generator, so instances made on different threads or at
' different moments tend to get different sequences.
Imports System
Imports System.Xml
Imports System.IO
Imports System.Text

Public Class AiAgorithmsHelper
  Private m_Random As Random = New Random
  Public Sub New()
    Dim id As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
    Dim ticks As Integer = CInt(DateTime.Now.Ticks Mod 100000)
    ' Mixes the tick remainder with the thread id using integer division; e.g. ticks 500 and id 3
    ' give 1500 + 3 + 166 = 1669.
    Dim seed As Integer = ticks * id + id + ticks \ id
    m_Random = New Random(seed)
  End Sub
  Public Function NextRandomNumber(ByVal start As Double, ByVal [end] As Double) As Double
    Dim dif As Double = [end] - start
    ' NextDouble lies in [0, 1), so the result runs from start up to but not including end.
    Return start + (m_Random.NextDouble() * dif)
  End Function

  Public Function NextRandomNumber(ByVal start As Integer, ByVal [end] As Integer) As Integer
    ' As with Random.Next, end is excluded and start must not exceed end.
    Return m_Random.Next(start, [end])
  End Function

  Public Shared Function FormatXml(ByVal element As XmlElement) As String
    Dim sb As New StringBuilder()
    Using sw As New StringWriter(sb)
      Using xmlWriter As New XmlTextWriter(sw)
        'XmlTextWriter formats the XML
        xmlWriter.Formatting = Formatting.Indented
        element.WriteTo(xmlWriter)
      End Using
    End Using
    ' Read only after both writers are disposed, so all the indented text has been flushed into
    ' sb.
    Return sb.ToString()
  End Function

End Class
