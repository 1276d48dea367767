Partial Class AiSOToolsTree
    Inherits System.Windows.Forms.TreeView

    Private imgAITools As System.Windows.Forms.ImageList

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AiSOToolsTree))
        Me.imgAITools = New System.Windows.Forms.ImageList()
        Me.SuspendLayout()
        'imgAITools
        '
        Me.imgAITools.ImageStream = CType(resources.GetObject("imgAITools.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgAITools.TransparentColor = System.Drawing.Color.Transparent
        Me.imgAITools.Images.SetKeyName(0, "251.png")
        Me.imgAITools.Images.SetKeyName(1, "835.png")
        Me.imgAITools.Images.SetKeyName(2, "tool")
        Me.ResumeLayout(False)
        AddHandler Me.MouseDoubleClick, AddressOf AiSOToolsTree_MouseDoubleClick
    End Sub
End Class
