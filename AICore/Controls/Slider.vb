' Draws a vertical strip of tabs, each with a main label and a smaller gray second label, and
' reports hovering and clicks by tab index. All drawing goes through PaintMe onto one Graphics
' from CreateGraphics. That Graphics is first made in Load, so MMRUNNING keeps the mouse and paint
' handlers idle until then. Tabs stack from the top, each TabHeight pixels tall, so a mouse
' position maps to index Y \ TabHeight.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Controls
Public Class Slider
#Region " COLORS "
    Public Shared COLOR_GRAY As Color = Color.FromArgb(&HD3, &HD3, &HDF)
    Public Shared COLOR_SILV As Color = Color.FromArgb(&HC1, &HC8, &HD9)
    Public Shared COLOR_HOVR As Color = Color.FromArgb(&HA9, &HB4, &HC8)
#End Region
#Region " EVENTS "
    Public Event ItemHover(ByVal eIndex As Integer)
    Public Event SelectedIndexChanged(ByVal eIndex As Integer)

#End Region

#Region " INITIALIZE "
    Public BRS1 As Drawing2D.LinearGradientBrush
    Private GRX0 As Graphics
    Private MMRUNNING As Boolean
    Private Sub xSlider_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Uses Segoe UI at 9 points if it is installed, otherwise the control's current family.
        Me.Font = New Font(SAFEFONT("Segoe UI", Me.Font.FontFamily), 9, System.Drawing.FontStyle.Regular)
        GRX0 = Me.CreateGraphics
        MMRUNNING = True
    End Sub
#End Region
#Region " MOUSE HANDLERS "
    Private Sub xSlider_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim xOldHover As Integer = 0
        If Not MMRUNNING Then Exit Sub
        xOldHover = mHover
        ' E.g. with TabHeight 38, Y = 80 gives tab 2. Only a change of tab raises ItemHover and
        ' repaints.
        mHover = e.Y \ mTabHeight
        If mHover = xOldHover Then Exit Sub
        RaiseEvent ItemHover(mHover)
        PaintMe()
    End Sub
    Private Sub xSlider_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim xOldSelected As Integer = 0
        If Not MMRUNNING Then Exit Sub
        xOldSelected = mSelected
        mSelected = e.Y \ mTabHeight
        ' A click below the last tab restores the old selection and raises nothing.
        If mSelected > mTabs.GetUpperBound(0) Then mSelected = xOldSelected : Exit Sub
        If mSelected = xOldSelected Then Exit Sub
        RaiseEvent SelectedIndexChanged(mSelected)
        PaintMe()
    End Sub
    Private Sub xSlider_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        If Not MMRUNNING Then Exit Sub
        ' -1 means no tab is hovered, so the repaint drops the hover highlight.
        mHover = -1
        PaintMe()
    End Sub
    Private Sub xSlider_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If Not MMRUNNING Then Exit Sub
        PaintMe()
    End Sub
    Private Sub xSlider_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' A new Graphics is needed because one from CreateGraphics keeps the clip it had when it
        ' was created; the old one is released.
        If GRX0 IsNot Nothing Then GRX0.Dispose()
        GRX0 = Me.CreateGraphics()
    End Sub
#End Region

#Region " PROPERTIES "
    Private mTabs() As String = New String() {"Zero", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight"}
    Private mTabs2() As String = New String() {"", "", "", "", "", "", "", "", ""}
    Private mTabHeight As Integer = 38
    Private mHover As Integer = -1
    ''' <summary>
    ''' -1 means nothing is selected, so no tab gets the plain white fill.
    ''' </summary>
    Private mSelected As Integer = -1
    Public Property Tabs() As String()
        Get
            Return mTabs
        End Get
        Set(ByVal Value As String())
            mTabs = Value
            ' Keeps Tabs2 the same length as the new Tabs.
            Array.Resize(mTabs2, mTabs.GetUpperBound(0) + 1)
        End Set
    End Property
    Public Property Tabs2() As String()
        Get
            Return mTabs2
        End Get
        Set(ByVal Value As String())
            mTabs2 = Value
            ' Padded or cut to the length of Tabs so that PaintMe can index both arrays with one
            ' counter; setting Tabs resizes it the same way.
            Array.Resize(mTabs2, mTabs.GetUpperBound(0) + 1)
        End Set
    End Property
    Public Property TabHeight() As Integer
        Get
            Return mTabHeight
        End Get
        Set(ByVal Value As Integer)
            mTabHeight = Value
        End Set
    End Property
    Public ReadOnly Property Hover() As Integer
        Get
            Return mHover
        End Get
    End Property
    Public Property Selected() As Integer
        Get
            Return mSelected
        End Get
        Set(ByVal Value As Integer)
            ' The value is not checked against the number of tabs.
            mSelected = Value
            ' Shows the tab's page and marks it, as a click on the tab does.
            RaiseEvent SelectedIndexChanged(mSelected)
            Me.Invalidate()
        End Set
    End Property
#End Region


#Region " PINTE "
    Public PEND As New Pen(COLOR_GRAY)
    Public PENH As New Pen(COLOR_HOVR)
    ''' <summary>
    ''' Repaints every tab band, its separator lines, both labels and any hover or selection
    ''' highlight, then fills the space below the last tab.
    ''' </summary>
    Public Sub PaintMe()
        Dim xTabCount As Integer = 0
        Dim xPosY As Integer = 0
        Dim xRec As New Rectangle
        Dim FONT2 As Font = Nothing
        FONT2 = New Font(Me.Font.Name, 7, System.Drawing.FontStyle.Regular)
        Dim xTextBrush As New SolidBrush(Me.ForeColor)
        For xTabCount = 0 To mTabs.GetUpperBound(0)
            ' Only the last tab's brush is kept, for the space below the last tab.
            If BRS1 IsNot Nothing Then BRS1.Dispose()
            xPosY = (xTabCount + 1) * mTabHeight + 1
            ' For tab i the band starts at y = i * TabHeight and is TabHeight + 1 tall; e.g. tab 1
            ' at height 38 has xPosY 77 and covers y 38 to 76.
            xRec = New Rectangle(0, xPosY - mTabHeight - 1, Me.Width, mTabHeight + 1)
            ' The gradient is mirrored when docked right, with silver on the left then and on the
            ' right otherwise.
            If Me.Dock = DockStyle.Right Then
                BRS1 = New System.Drawing.Drawing2D.LinearGradientBrush(xRec, COLOR_SILV, Color.White, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)
            Else
                BRS1 = New System.Drawing.Drawing2D.LinearGradientBrush(xRec, Color.White, COLOR_SILV, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)
            End If
            If (xTabCount = mSelected) Then
                GRX0.FillRectangle(Brushes.White, xRec)
            Else
                GRX0.FillRectangle(BRS1, xRec)
            End If
            xPosY = xPosY - 2
            ' The white separator sits 2 pixels above the next band, and the gray line drawn next
            ' lies on this band's top edge; e.g. tab 0 at height 38 gets lines at y 37 and 0.
            GRX0.DrawLine(Pens.White, Convert.ToSingle(Me.Width * 0.1), xPosY, Convert.ToSingle(Me.Width - Me.Width * 0.1), xPosY)
            xPosY = xPosY + 1
            GRX0.DrawLine(PEND, Convert.ToInt32(Me.Width * 0.1), xPosY - mTabHeight, Convert.ToInt32(Me.Width - Me.Width * 0.1), xPosY - mTabHeight)
            ' Both labels are centered vertically in the band, the main one at 20% of the width
            ' and the 7-point second label at 70%.
            GRX0.DrawString(mTabs(xTabCount), Me.Font, xTextBrush, Convert.ToSingle(Me.Width * 0.2), xPosY - mTabHeight \ 2 - Me.Font.Height \ 2)
            GRX0.DrawString(mTabs2(xTabCount), FONT2, Brushes.Gray, Convert.ToSingle(Me.Width - Me.Width * 0.3), xPosY - mTabHeight \ 2 - FONT2.Height \ 2)

            If Me.Dock = DockStyle.Right Then
                ' A hovered or selected tab gets lines along its top and bottom plus three blue
                ' vertical lines at the right edge.
                If Not ((xTabCount = mHover) Or (xTabCount = mSelected)) Then Continue For 'Not selected and not mouse hover
                'Draw hightline 
                GRX0.DrawLine(PENH, Me.Width - 2, xPosY - mTabHeight, 0, xPosY - mTabHeight)
                GRX0.DrawLine(PENH, Me.Width - 2, xPosY - 1, 0, xPosY - 1)
                GRX0.DrawLine(Pens.DodgerBlue, Me.Width - 1, xPosY - mTabHeight + 1, Me.Width - 1, xPosY - 2)
                GRX0.DrawLine(Pens.DodgerBlue, Me.Width - 2, xPosY - mTabHeight, Me.Width - 2, xPosY - 1)
                GRX0.DrawLine(Pens.DodgerBlue, Me.Width - 3, xPosY - mTabHeight, Me.Width - 3, xPosY - 1)
            Else
                ' The same highlight drawn at the left edge.
                If Not ((xTabCount = mHover) Or (xTabCount = mSelected)) Then Continue For 'Not selected and not mouse hover
                GRX0.DrawLine(PENH, 2, xPosY - mTabHeight, Me.Width, xPosY - mTabHeight)
                GRX0.DrawLine(PENH, 2, xPosY - 1, Me.Width, xPosY - 1)
                GRX0.DrawLine(Pens.DodgerBlue, 0, xPosY - mTabHeight + 1, 0, xPosY - 2)
                GRX0.DrawLine(Pens.DodgerBlue, 1, xPosY - mTabHeight, 1, xPosY - 1)
                GRX0.DrawLine(Pens.DodgerBlue, 2, xPosY - mTabHeight, 2, xPosY - 1)
            End If

        Next
        FONT2.Dispose()
        xTextBrush.Dispose()
        ' E.g. nine tabs of 38 end at y 342; a taller control has the rest filled with the last
        ' tab's brush.
        xPosY = mTabHeight * (mTabs.GetUpperBound(0) + 1)
        If xPosY >= Me.Height Then Exit Sub
        xRec = New Rectangle(0, xPosY, Me.Width, Me.Height - xPosY)
        GRX0.FillRectangle(BRS1, xRec)
    End Sub
#End Region

    ''' <summary>
    ''' Picks an installed family whose name matches exactly, otherwise falls back to xSecondry.
    ''' </summary>
    Private Function SAFEFONT(ByVal xPrimary As String, ByRef xSecondry As FontFamily) As FontFamily
        Dim xFAMS As FontFamily() = FontFamily.Families
        For Each FAMI As FontFamily In xFAMS
            If FAMI.Name = xPrimary Then Return FAMI
        Next
        Return xSecondry
    End Function

    Private Sub xSlider_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Writes the new size to the trace output on each resize.
        Trace.WriteLine(Me.Size.ToString)
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
End Namespace
