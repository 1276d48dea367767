Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting
Imports AI.Core

''' <summary>
''' The program's main window: the tool tree, the map, the convergence chart, the output box and
''' the progress bar, joined in one AiHost, with the run controls of the host's TrackCancel.
''' </summary>
Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Built once in the constructor. The run buttons and the refresh handler reach the current run
    ''' through the host's TrackCancel.
    ''' </summary>
    Private ReadOnly m_Tree As New AiSOToolsTree()
    Private ReadOnly m_Map As New DotSpatial.Controls.Map()
    Private ReadOnly m_Chart As New Chart()
    Private ReadOnly m_Output As New RichTextBox()
    Private ReadOnly m_ProgressBar As New AIProgressBar()
    Private ReadOnly m_RunControls As New ToolStrip()
    Private ReadOnly m_Host As AiHost

    Public Sub New()
        Text = "ZENRATOR"
        Size = New Size(1100, 750)
        m_Chart.ChartAreas.Add("Run Graph")
        m_Chart.Titles.Add("Convergence")
        ' One writer serves as both the console output and the console log, so both streams land
        ' in the same box.
        Dim writer As New ConsoleRichTextBoxWriter(m_Output)
        m_Host = New AiHost(m_Map, m_Tree, writer, writer, m_ProgressBar, m_Chart)
        AddHandler m_Host.OnRefreshRequest, AddressOf Host_OnRefreshRequest

        ' RefreshRunControls enables the buttons by index, so this order is fixed: Pause 0,
        ' Continue 1, Next step 2, Cancel 3, Modify parameters 4. Inserting or reordering a button
        ' means changing those indexes too.
        AddRunControl("Pause", Sub(t) t.Pause())
        AddRunControl("Continue", Sub(t) t.Continue())
        AddRunControl("Next step", Sub(t) t.NextStep())
        AddRunControl("Cancel", Sub(t) t.Cancel())
        AddRunControl("Modify parameters", Sub(t) t.ModifiyParameter())

        Dim bottom As New SplitContainer With {.Dock = DockStyle.Fill}
        m_Chart.Dock = DockStyle.Fill
        m_Output.Dock = DockStyle.Fill
        bottom.Panel1.Controls.Add(m_Chart)
        bottom.Panel2.Controls.Add(m_Output)
        Dim right As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        m_Map.Dock = DockStyle.Fill
        right.Panel1.Controls.Add(m_Map)
        right.Panel2.Controls.Add(bottom)
        Dim main As New SplitContainer With {.Dock = DockStyle.Fill}
        m_Tree.Dock = DockStyle.Fill
        main.Panel1.Controls.Add(m_Tree)
        main.Panel2.Controls.Add(right)
        Dim status As New StatusStrip()
        status.Items.Add(m_ProgressBar)
        ' The Fill container is added before the two strips, so the strips dock to their edges
        ' first and it fills only what remains.
        Controls.Add(main)
        Controls.Add(m_RunControls)
        Controls.Add(status)
        main.SplitterDistance = 220
        right.SplitterDistance = 380
        bottom.SplitterDistance = 480
        ' With no run yet, TrackCancel is Nothing and the status stays Free, so all five buttons
        ' start disabled.
        RefreshRunControls()

        ' Tools are read from the SOTools folder beside the executable. The folder and the host
        ' are both assigned before LoadSOTools is called.
        m_Tree.SOToolsDir = Path.Combine(Application.StartupPath, "SOTools")
        m_Tree.ToolHost = m_Host
        m_Tree.LoadSOTools()
    End Sub

    Public ReadOnly Property Host() As AiHost
        Get
            Return m_Host
        End Get
    End Property

    Private Sub AddRunControl(ByVal nCaption As String, ByVal nAction As Action(Of ITrackCancel))
        Dim button As New ToolStripButton(nCaption)
        ' TrackCancel is read at click time, so the button acts on whichever run is current, and
        ' with no run the click does nothing.
        AddHandler button.Click, Sub() If m_Host.TrackCancel IsNot Nothing Then nAction(m_Host.TrackCancel)
        m_RunControls.Items.Add(button)
    End Sub

    ''' <summary>
    ''' The tracker raises this from the run's thread, so the buttons are set on the window's own.
    ''' </summary>
    Private Sub Host_OnRefreshRequest(ByVal sender As Object, ByVal e As RefreshRequestEventArgs)
        ' BeginInvoke needs a window handle, hence the check. It also returns at once, so the
        ' run's thread is not held while the buttons update.
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf RefreshRunControls))
    End Sub

    Private Sub RefreshRunControls()
        Dim status As TaskStatus = TaskStatus.Free
        If m_Host.TrackCancel IsNot Nothing Then status = m_Host.TrackCancel.TaskStatus
        ' For example, status Pause makes waiting true, which enables Continue, Next step, Cancel
        ' and Modify parameters while Pause stays off. Status NextStep enables only Cancel.
        Dim running As Boolean = status = TaskStatus.Running OrElse status = TaskStatus.Continue
        Dim waiting As Boolean = status = TaskStatus.Executing OrElse status = TaskStatus.Pause
        m_RunControls.Items(0).Enabled = running
        m_RunControls.Items(1).Enabled = waiting
        m_RunControls.Items(2).Enabled = waiting
        m_RunControls.Items(3).Enabled = running OrElse waiting OrElse status = TaskStatus.NextStep
        m_RunControls.Items(4).Enabled = running OrElse waiting
    End Sub

    Public Shared Sub Main()
        ' Visual styles must be turned on before the first control is created, so this comes
        ' before the form is built.
        Application.EnableVisualStyles()
        Application.Run(New MainForm())
    End Sub
End Class
