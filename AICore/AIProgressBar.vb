''' <summary>
''' Lets code that holds only an IProgressor show, hide, range and fill this status-strip bar;
''' Message is stored here but this class never draws it.
''' </summary>
Public Class AIProgressBar
  Inherits Windows.Forms.ToolStripProgressBar
  Implements IProgressor

    Private m_Message As String
    Public Property Message() As String Implements IProgressor.Message
        Get
            Return m_Message
        End Get
        Set(ByVal value As String)
            m_Message = value
        End Set
    End Property
  Public Sub Hide() Implements IProgressor.Hide
    Me.Visible = False
  End Sub

  Public Sub Show() Implements IProgressor.Show
    Me.Visible = True
  End Sub

  ''' <summary>
  ''' The value is clamped to the range from Minimum to Maximum.
  ''' </summary>
  Public Sub SetValue(ByVal nValue As Integer) Implements IProgressor.SetValue
    ' For a 0 to 100 range, -5 gives 0, 40 gives 40 and 150 gives 100.
    If nValue < Me.Minimum Then
      Me.Value = Me.Minimum
    ElseIf nValue < Me.Maximum Then
      Me.Value = nValue
    Else
      ' A value equal to Maximum also lands here, with the same result.
      Me.Value = Me.Maximum
    End If
  End Sub

  Public Property MaxValue() As Integer Implements IProgressor.MaxValue
    Get
      Return Me.Maximum
    End Get
    Set(ByVal value As Integer)
      Me.Maximum = value
    End Set
  End Property

  Public Property MinValue() As Integer Implements IProgressor.MinValue
    Get
      Return Me.Minimum
    End Get
    Set(ByVal value As Integer)
      Me.Minimum = value
    End Set
  End Property
  ''' <summary>
  ''' Restores the 0 to 100 range with the bar empty.
  ''' </summary>
  Public Sub Reset() Implements IProgressor.Reset
    Me.Minimum = 0
    Me.Maximum = 100
    ' Value is set last, once the range is back to 0 to 100, so 0 lies inside it.
    Me.Value = 0
  End Sub

End Class
