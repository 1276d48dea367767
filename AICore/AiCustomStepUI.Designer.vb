Partial Public Class AiCustomStepUI
    Inherits System.Windows.Forms.UserControl

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary> 
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param> 
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    ''' <summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor.
    ''' </summary> 
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    End Sub

#End Region

    Private components As System.ComponentModel.IContainer = Nothing

End Class
