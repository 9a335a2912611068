<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmModelloMod
    Inherits nsControls.frmBase

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
    'Non modificarla mai nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmModelloMod))
        Me.sts = New System.Windows.Forms.StatusStrip()
        Me.lblMessaggio = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tlsMenu = New nsControls.toolStripExt()
        Me.bttSalva = New System.Windows.Forms.ToolStripButton()
        Me.bttNuovo = New System.Windows.Forms.ToolStripButton()
        Me.bttAnnulla = New System.Windows.Forms.ToolStripButton()
        Me.bttSalvaImpostazioni = New System.Windows.Forms.ToolStripButton()
        Me.bttGeneraCodice = New System.Windows.Forms.ToolStripButton()
        Me.bttHelp = New System.Windows.Forms.ToolStripButton()
        Me.sts.SuspendLayout()
        Me.tlsMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'sts
        '
        Me.sts.BackColor = System.Drawing.Color.Lavender
        Me.sts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblMessaggio})
        Me.sts.Location = New System.Drawing.Point(0, 333)
        Me.sts.Name = "sts"
        Me.sts.Size = New System.Drawing.Size(576, 22)
        Me.sts.SizingGrip = False
        Me.sts.TabIndex = 0
        Me.sts.Text = "StatusStrip1"
        '
        'lblMessaggio
        '
        Me.lblMessaggio.Name = "lblMessaggio"
        Me.lblMessaggio.Size = New System.Drawing.Size(57, 17)
        Me.lblMessaggio.Text = "Messaggio"
        '
        'tlsMenu
        '
        Me.tlsMenu.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tlsMenu.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tlsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.bttSalva, Me.bttNuovo, Me.bttAnnulla, Me.bttSalvaImpostazioni, Me.bttGeneraCodice, Me.bttHelp})
        Me.tlsMenu.Location = New System.Drawing.Point(0, 355)
        Me.tlsMenu.Name = "tlsMenu"
        Me.tlsMenu.Size = New System.Drawing.Size(576, 39)
        Me.tlsMenu.TabIndex = 1
        Me.tlsMenu.Text = "ToolStrip1"
        '
        'bttSalva
        '
        Me.bttSalva.AutoToolTip = False
        Me.bttSalva.Image = My.Resources.Resources.frmMSalva
        Me.bttSalva.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.bttSalva.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.bttSalva.Name = "bttSalva"
        Me.bttSalva.Size = New System.Drawing.Size(76, 36)
        Me.bttSalva.Text = "  Salva"
        '
        'bttNuovo
        '
        Me.bttNuovo.AutoToolTip = False
        Me.bttNuovo.Image = My.Resources.Resources.frmMNuovo
        Me.bttNuovo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.bttNuovo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.bttNuovo.Name = "bttNuovo"
        Me.bttNuovo.Size = New System.Drawing.Size(74, 36)
        Me.bttNuovo.Text = "Nuovo"
        '
        'bttAnnulla
        '
        Me.bttAnnulla.AutoToolTip = False
        Me.bttAnnulla.Image = My.Resources.Resources.frmMAnnulla
        Me.bttAnnulla.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.bttAnnulla.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.bttAnnulla.Name = "bttAnnulla"
        Me.bttAnnulla.Size = New System.Drawing.Size(75, 36)
        Me.bttAnnulla.Text = "Annulla"
        '
        'bttSalvaImpostazioni
        '
        Me.bttSalvaImpostazioni.AutoToolTip = False
        Me.bttSalvaImpostazioni.BackColor = System.Drawing.Color.Lavender
        Me.bttSalvaImpostazioni.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.bttSalvaImpostazioni.Image = CType(resources.GetObject("bttSalvaImpostazioni.Image"), System.Drawing.Image)
        Me.bttSalvaImpostazioni.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.bttSalvaImpostazioni.Name = "bttSalvaImpostazioni"
        Me.bttSalvaImpostazioni.Size = New System.Drawing.Size(100, 36)
        Me.bttSalvaImpostazioni.Text = "Salva Impostazioni"
        Me.bttSalvaImpostazioni.Visible = False
        '
        'bttGeneraCodice
        '
        Me.bttGeneraCodice.AutoToolTip = False
        Me.bttGeneraCodice.BackColor = System.Drawing.Color.Lavender
        Me.bttGeneraCodice.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.bttGeneraCodice.Image = CType(resources.GetObject("bttGeneraCodice.Image"), System.Drawing.Image)
        Me.bttGeneraCodice.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.bttGeneraCodice.Name = "bttGeneraCodice"
        Me.bttGeneraCodice.Size = New System.Drawing.Size(79, 36)
        Me.bttGeneraCodice.Text = "Genera codice"
        Me.bttGeneraCodice.Visible = False
        '
        'bttHelp
        '
        Me.bttHelp.AutoToolTip = False
        Me.bttHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.bttHelp.Image = My.Resources.Resources.frmMHelp
        Me.bttHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.bttHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.bttHelp.Name = "bttHelp"
        Me.bttHelp.Size = New System.Drawing.Size(36, 36)
        Me.bttHelp.Text = "Help"
        Me.bttHelp.Visible = False
        '
        'frmModelloMod
        '
        Me.AllowDrop = True
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(576, 394)
        Me.Controls.Add(Me.sts)
        Me.Controls.Add(Me.tlsMenu)
        Me.DoubleBuffered = True
        Me.KeyPreview = True
        Me.Name = "frmModelloMod"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmModelloMod"
        Me.sts.ResumeLayout(False)
        Me.sts.PerformLayout()
        Me.tlsMenu.ResumeLayout(False)
        Me.tlsMenu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents tlsMenu As nsControls.toolStripExt
    Public WithEvents bttSalva As System.Windows.Forms.ToolStripButton
    Public WithEvents sts As System.Windows.Forms.StatusStrip
    Friend WithEvents lblMessaggio As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents bttSalvaImpostazioni As System.Windows.Forms.ToolStripButton
    Public WithEvents bttAnnulla As System.Windows.Forms.ToolStripButton
    Public WithEvents bttNuovo As System.Windows.Forms.ToolStripButton
    Friend WithEvents bttGeneraCodice As System.Windows.Forms.ToolStripButton
    Public WithEvents bttHelp As System.Windows.Forms.ToolStripButton
End Class
