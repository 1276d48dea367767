' Builds a tree of pluggable tools found in DLL files on disk and starts a tool when the user
' double-clicks it. It also defines the host object that hands those tools the map, console
' writers, progress bar and chart. LoadSOTools makes sure the tool folder exists, clears the tree,
' then scans that folder and each of its direct subfolders. Each type that implements an interface
' named ISOTool is created, given the host, initialized and filed under a category node. ToolHost
' must be set before LoadSOTools runs, because each tool receives the host while it loads.
Imports System.Reflection
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO

Public Class AiSOToolsTree
    Private m_Host As AiHost
    Private m_SOToolDirName As String = ""
    Public Sub New()
        Me.InitializeComponent()
        ' Assigning the image list lets the ImageIndex values set in AddToolToTree resolve to
        ' pictures.
        Me.ImageList = Me.imgAITools
    End Sub
    Public Property SOToolsDir() As String
        Get
            Return m_SOToolDirName
        End Get
        Set(ByVal value As String)
            m_SOToolDirName = value
        End Set
    End Property
    Public Property ToolHost() As AiHost
        Get
            Return m_Host
        End Get
        Set(ByVal value As AiHost)
            m_Host = value
        End Set
    End Property
    Public Sub LoadSOTools()
        Try
            CheckISOToolsDir()
            Me.Nodes.Clear()
            LoadSOToolsFromDir(m_SOToolDirName)
            'Load SOTools in the sub-dir of the SOTools dir
            Dim curDir As DirectoryInfo = New DirectoryInfo(m_SOToolDirName)
            ' GetDirectories lists only direct children, so DLLs nested two levels down are not
            ' loaded.
            Dim ToolDirs() As DirectoryInfo = curDir.GetDirectories()
            For i = 0 To ToolDirs.Length - 1
                LoadSOToolsFromDir(ToolDirs(i).FullName)
            Next
            Me.ExpandAll()
            ' Preselects the second tool of the first category, but only when that category holds
            ' at least two.
            If Me.Nodes.Count > 0 AndAlso Me.Nodes(0).Nodes.Count > 1 Then
                Me.SelectedNode = Me.Nodes(0).Nodes(1)
            End If
        Catch ex As Exception
            ' Any failure here, such as a folder that cannot be listed, stops loading with a
            ' message box and keeps the nodes added so far.
            MessageBox.Show("Read Tools Faild，" & ex.Message)
        End Try
    End Sub
    Private Sub CheckISOToolsDir()
        Try
            ' Errors are swallowed here; a folder that still cannot be read then surfaces as
            ' LoadSOTools' message box.
            If IO.Directory.Exists(m_SOToolDirName) = False Then IO.Directory.CreateDirectory(m_SOToolDirName)
        Catch
        End Try
    End Sub
    Private Sub LoadSOToolsFromDir(ByVal nFilePath As String)
        Try
            Dim curDir As DirectoryInfo = New DirectoryInfo(nFilePath)
            Dim curFiles() As FileInfo = curDir.GetFiles("*.dll")
            For i = 0 To curFiles.Length - 1
                ' The nested Try blocks limit the damage: a DLL that cannot be loaded or typed is
                ' skipped, and so is a type that cannot be created or initialized, while the rest
                ' go on.
                Try
                    Dim xAsm As Assembly = Assembly.LoadFrom(curFiles(i).FullName)
                    Dim types() As Type = xAsm.GetTypes()
                    For Each t As Type In types
                        Try
                            ' Is the ISOTool Interface defined? 
                            Dim toolInterface As Type = t.GetInterface("ISOTool")
                            If toolInterface Is Nothing Then Continue For
                            ' Create the instance of the ISOTool 
                            Dim SOTool As ISOTool = CType(Activator.CreateInstance(t), ISOTool)
                            If SOTool Is Nothing Then Continue For
                            ' The host is set before InitializeTool, so initialization can already
                            ' use it.
                            SOTool.Host = m_Host
                            SOTool.InitializeTool()
                            AddToolToTree(SOTool)
                        Catch
                        End Try
                    Next 't
                Catch
                End Try
            Next 'curfile
        Catch
        End Try
    End Sub
    Private Sub AddToolToTree(ByVal nCurTool As ISOTool)
        Dim CategoryStr As String = nCurTool.Category.Trim
        ' Tools with a blank or whitespace category go under the default category text.
        If CategoryStr = "" Then CategoryStr = AI.Core.TextString.ArtificialImmuneSystem

        'Add a category node for the AI tool if it does not exsit
        Dim nCategoryNode As TreeNode = Nothing
        ' Category nodes are found by exact text among top-level nodes. The first tool of a new
        ' category creates its node.
        For i = 0 To Me.Nodes.Count - 1
            If Me.Nodes(i).Text = CategoryStr Then
                nCategoryNode = Me.Nodes(i)
                Exit For
            End If
        Next
        If nCategoryNode Is Nothing Then
            nCategoryNode = New TreeNode
            nCategoryNode.Text = CategoryStr
            Me.Nodes.Add(nCategoryNode)
            ' Image 1 marks category nodes; the double-click handler relies on ImageIndex <= 1 to
            ' ignore them.
            nCategoryNode.ImageIndex = 1
            nCategoryNode.SelectedImageIndex = 1
            nCategoryNode.StateImageIndex = 1
        End If

        'Add the AI tool to the category node
        Dim AiToolNode As TreeNode = New TreeNode
        AiToolNode.Tag = nCurTool
        AiToolNode.Name = nCurTool.Name
        AiToolNode.Text = nCurTool.Caption
        nCategoryNode.Nodes.Add(AiToolNode)
        If nCurTool.Icon IsNot Nothing Then
            imgAITools.Images.Add(nCurTool.Icon)
            ' The icon is appended to the list, so its index is Count - 1; e.g. with three images
            ' already present it gets index 3.
            AiToolNode.ImageIndex = imgAITools.Images.Count - 1
            AiToolNode.SelectedImageIndex = imgAITools.Images.Count - 1
            AiToolNode.StateImageIndex = imgAITools.Images.Count - 1
        Else
            ' Image 2 is the shared picture for tools that supply no icon.
            AiToolNode.ImageIndex = 2
            AiToolNode.SelectedImageIndex = 2
            AiToolNode.StateImageIndex = 2
        End If
    End Sub

    Private Sub AiSOToolsTree_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim maxWorkerThreads As Integer = 0
            Dim maxCompletionThreads As Integer = 0
            System.Threading.ThreadPool.GetMaxThreads(maxWorkerThreads, maxCompletionThreads)

            Dim availableWorkerThreads As Integer = 0
            Dim availableCompletionThreads As Integer = 0
            System.Threading.ThreadPool.GetAvailableThreads(availableWorkerThreads, availableCompletionThreads)

            ' Counts thread-pool worker threads in use; e.g. a maximum of 1023 with 1022 available
            ' gives 1, and no tool is started while any pool work runs.
            Dim Active As Integer = maxWorkerThreads - availableWorkerThreads

            If Active > 0 Then
                MessageBox.Show("There is a task is running now, Please wait ", "Wait", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim curNode As TreeNode = Me.GetNodeAt(e.X, e.Y)
            ' Clicks on empty space, on nodes with image 0 or 1, or on nodes without a tool do
            ' nothing.
            If curNode Is Nothing OrElse curNode.ImageIndex <= 1 OrElse curNode.Tag Is Nothing Then Exit Sub

            Dim xSOTool As ISOTool
            xSOTool = TryCast(curNode.Tag, ISOTool)
            ' Exceptions thrown while starting the tool end in the empty Catch, with no message.
            xSOTool.StartISOTool(m_Host)
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' Carries no data; raising the event is the request itself.
''' </summary>
Public Class RefreshRequestEventArgs
    Inherits System.EventArgs
    
End Class
''' <summary>
''' Gathers the controls and writers a tool works with. All of them are fixed at construction, apart
''' from MOToolType and TrackCancel.
''' </summary>
Public Class AiHost
    Public Delegate Sub RefreshRequest(ByVal serder As Object, ByVal e As RefreshRequestEventArgs)
    Public Event OnRefreshRequest As RefreshRequest

    Private m_Map As DotSpatial.Controls.Map
    Private m_SOTools As AiSOToolsTree
    Private m_ConsoleOutput As System.IO.TextWriter
    Private m_ConsoleLog As System.IO.TextWriter
    Private m_ProgressBar As AIProgressBar
    Private m_ITrackCancel As ITrackCancel
    Private m_GraphControl As System.Windows.Forms.DataVisualization.Charting.Chart
    ''' <summary>
    ''' Stays single objective until someone sets MOToolType.
    ''' </summary>
    Private _MOToolType As enumMOToolType = enumMOToolType.SingleObjective 'Single objective or multi objectives
    Public Sub New(ByVal nMap As DotSpatial.Controls.Map, ByVal nSOTools As AiSOToolsTree, ByVal nConsoleOutput As System.IO.TextWriter, ByVal nConsoleLog As System.IO.TextWriter, ByVal nProgressBar As AIProgressBar, ByVal nGraphControl As System.Windows.Forms.DataVisualization.Charting.Chart)
        m_Map = nMap
        m_SOTools = nSOTools
        m_ConsoleOutput = nConsoleOutput
        m_ConsoleLog = nConsoleLog
        m_ProgressBar = nProgressBar
        m_GraphControl = nGraphControl
    End Sub
    Public ReadOnly Property GraphControl() As System.Windows.Forms.DataVisualization.Charting.Chart
        Get
            Return m_GraphControl
        End Get
    End Property
    Public Property MOToolType() As enumMOToolType
        Get
            Return _MOToolType
        End Get
        Set(ByVal value As enumMOToolType)
            _MOToolType = value
        End Set
    End Property
    Public Property TrackCancel() As AI.Core.ITrackCancel
        Get
            Return m_ITrackCancel
        End Get
        Set(ByVal value As AI.Core.ITrackCancel)
            m_ITrackCancel = value
        End Set
    End Property
    Public ReadOnly Property MapControl() As DotSpatial.Controls.Map
        Get
            Return m_Map
        End Get
    End Property
    Public ReadOnly Property SOTools() As System.Windows.Forms.TreeView
        Get
            ' The tool tree is handed out as its TreeView base type.
            Return m_SOTools
        End Get
    End Property
    Public ReadOnly Property ConsoleOutput() As IO.TextWriter
        Get
            Return m_ConsoleOutput
        End Get
    End Property
    Public ReadOnly Property ConsoleLog() As IO.TextWriter
        Get
            Return m_ConsoleLog
        End Get
    End Property
    Public ReadOnly Property ProgressBar() As AIProgressBar
        Get
            Return m_ProgressBar
        End Get
    End Property
    Public Sub Refresh()
        Dim xArg As RefreshRequestEventArgs = New RefreshRequestEventArgs
        ' With no handlers attached, RaiseEvent does nothing.
        RaiseEvent OnRefreshRequest(Me, xArg)
    End Sub
End Class
