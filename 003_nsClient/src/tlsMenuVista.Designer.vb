Partial Class tlsMenuVista
    Inherits nsControls.toolStripExt

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.GripStyle = ToolStripGripStyle.Hidden
        Me.ResumeLayout(False)
    End Sub

End Class
