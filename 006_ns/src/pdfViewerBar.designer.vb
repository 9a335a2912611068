<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class pdfViewerBar
    Inherits System.Windows.Forms.ToolStrip

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'pdfViewerBar
        '
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents tsPrint As System.Windows.Forms.ToolStripButton
    Public WithEvents tsPrevious As System.Windows.Forms.ToolStripButton
    Public WithEvents tsPageLabel As System.Windows.Forms.ToolStripLabel
    Public WithEvents tsNext As System.Windows.Forms.ToolStripButton
    Public WithEvents tsZoomOut As System.Windows.Forms.ToolStripButton
    Public WithEvents tsZoomIn As System.Windows.Forms.ToolStripButton
    Public WithEvents tsFitPage As System.Windows.Forms.ToolStripButton
    Public WithEvents tsFitWidth As System.Windows.Forms.ToolStripButton
End Class
