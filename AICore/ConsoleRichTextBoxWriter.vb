' Writes text sent through a TextWriter into a RichTextBox. A call from another thread is queued
' to the control's thread by BeginInvoke. The queued call uses a delegate that points back at the
' same method, which then runs there with InvokeRequired false and appends the text.
Imports System
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Public Class ConsoleRichTextBoxWriter
    Inherits System.IO.TextWriter
    Private m_RichTextBox As RichTextBox
    Public ReadOnly Property TextBox() As RichTextBox
        Get
            Return m_RichTextBox
        End Get
    End Property

    Public Sub New(ByVal nRichTextBox As RichTextBox)
        m_RichTextBox = nRichTextBox
        m_Write = New WriteFunc(AddressOf Write)
        m_Writeline = New WriteFunc(AddressOf WriteLine)
    End Sub
    Private Delegate Sub WriteFunc(ByVal value As String)
    Private m_Write As WriteFunc
    Private m_Writeline As WriteFunc

    Public Overrides ReadOnly Property Encoding() As System.Text.Encoding
        Get
            Return Encoding.UTF8
        End Get
    End Property
    Public Overrides Sub Write(ByVal value As String)
        If m_RichTextBox.InvokeRequired Then
            ' BeginInvoke does not wait, so the writing thread is not blocked; queued writes run
            ' in order on the control's thread.
            m_RichTextBox.BeginInvoke(m_Write, New Object() {value})
        Else
            ' Every piece of text starts on a new line, so Write and WriteLine differ only in
            ' WriteLine's scroll to the caret.
            m_RichTextBox.AppendText(ControlChars.Lf)
            m_RichTextBox.AppendText(value)
            m_RichTextBox.Focus()
        End If
    End Sub

    Public Overrides Sub WriteLine(ByVal value As String)
        If m_RichTextBox.InvokeRequired Then
            m_RichTextBox.BeginInvoke(m_Writeline, New Object() {value})
        Else
            m_RichTextBox.AppendText(ControlChars.Lf)
            m_RichTextBox.AppendText(value)
            m_RichTextBox.Focus()
            m_RichTextBox.ScrollToCaret()
        End If
    End Sub


End Class
