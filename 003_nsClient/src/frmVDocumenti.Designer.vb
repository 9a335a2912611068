Imports ns
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVDocumenti
    Inherits nsClient.frmModelloVista

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ofd = New System.Windows.Forms.OpenFileDialog
        Me.dgvControl = New nsControls.ndGriglia
        Me.pnl = New nsClient.pnlFilterVista
        Me.sts = New nsClient.stsStatusVista
        Me.mnu = New nsClient.tlsMenuVista
        Me.btnApri = New System.Windows.Forms.ToolStripButton
        Me.btnCreaDaModello = New System.Windows.Forms.ToolStripButton
        Me.btnAllega = New System.Windows.Forms.ToolStripButton
        Me.btnRinomina = New System.Windows.Forms.ToolStripButton
        Me.btnScarica = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.sfd = New System.Windows.Forms.SaveFileDialog
        Me.fsw = New System.IO.FileSystemWatcher
        CType(Me.dgvControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnu.SuspendLayout()
        CType(Me.fsw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvControl
        '
        Me.dgvControl.AllowDrop = True
        Me.dgvControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvControl.Location = New System.Drawing.Point(0, 72)
        Me.dgvControl.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.dgvControl.Name = "dgvControl"
        Me.dgvControl.RowHeadersWidth = 40
        Me.dgvControl.RowTemplate.ReadOnly = True
        Me.dgvControl.Size = New System.Drawing.Size(721, 402)
        Me.dgvControl.TabIndex = 3
        '
        'pnl
        '
        Me.pnl.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.pnl.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnl.Location = New System.Drawing.Point(0, 39)
        Me.pnl.Name = "pnl"
        Me.pnl.Size = New System.Drawing.Size(721, 33)
        Me.pnl.TabIndex = 2
        '
        'sts
        '
        Me.sts.lblConnesso.Name = "lblConnesso"
        Me.sts.lblConnesso.Size = New System.Drawing.Size(0, 17)
        Me.sts.Location = New System.Drawing.Point(0, 474)
        Me.sts.Name = "sts"
        Me.sts.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.sts.Size = New System.Drawing.Size(721, 22)
        Me.sts.TabIndex = 1
        Me.sts.Text = "StsStatusVista1"
        '
        'mnu
        '
        Me.mnu.btnDocumenti.Name = "btnDocumenti"
        Me.mnu.btnDocumenti.Size = New System.Drawing.Size(72, 36)
        Me.mnu.btnDuplica.Name = "btnDuplica"
        Me.mnu.btnDuplica.Size = New System.Drawing.Size(77, 36)
        Me.mnu.btnElimina.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnu.btnElimina.Name = "btnElimina"
        Me.mnu.btnElimina.Size = New System.Drawing.Size(75, 36)
        Me.mnu.btnEsportaExcel.Name = "btnEsportaExcel"
        Me.mnu.btnEsportaExcel.Size = New System.Drawing.Size(68, 36)
        Me.mnu.btnEsportaExcel.Text = "Excel"
        Me.mnu.btnHelp.Name = "btnHelp"
        Me.mnu.btnHelp.Size = New System.Drawing.Size(82, 36)
        Me.mnu.btnImporta.Name = "btnImporta"
        Me.mnu.btnImporta.Size = New System.Drawing.Size(82, 36)
        Me.mnu.btnModifica.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnu.btnModifica.Name = "btnModifica"
        Me.mnu.btnModifica.Size = New System.Drawing.Size(82, 36)
        Me.mnu.btnNuovo.Name = "btnNuovo"
        Me.mnu.btnNuovo.Size = New System.Drawing.Size(113, 36)
        Me.mnu.btnNuovo.Visible = False
        Me.mnu.btnSalvaImpostazioni.Name = "btnSalvaImpostazioni"
        Me.mnu.btnSalvaImpostazioni.Size = New System.Drawing.Size(100, 36)
        Me.mnu.btnStampa.Name = "btnStampa"
        Me.mnu.btnStampa.Size = New System.Drawing.Size(79, 36)
        Me.mnu.btnStampa.Visible = False
        Me.mnu.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.mnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu.btnHelp, Me.btnApri, Me.mnu.btnImporta, Me.mnu.btnModifica, Me.mnu.btnElimina, Me.mnu.btnNuovo, Me.mnu.btnDuplica, Me.mnu.btnStampa, Me.btnCreaDaModello, Me.btnAllega, Me.mnu.btnDocumenti, Me.btnRinomina, Me.btnScarica, Me.ToolStripSeparator1, Me.mnu.btnEsportaExcel, Me.mnu.btnSalvaImpostazioni})
        Me.mnu.Location = New System.Drawing.Point(0, 0)
        Me.mnu.Name = "mnu"
        Me.mnu.Size = New System.Drawing.Size(721, 39)
        Me.mnu.TabIndex = 0
        Me.mnu.Text = "TlsMenuVista1"
        '
        'btnApri
        '
        Me.btnApri.Image = My.Resources.Resources.frmVApri
        Me.btnApri.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnApri.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnApri.Name = "btnApri"
        Me.btnApri.Size = New System.Drawing.Size(62, 36)
        Me.btnApri.Text = "Apri"
        '
        'btnCreaDaModello
        '
        Me.btnCreaDaModello.Image = My.Resources.Resources.frmVNuovo
        Me.btnCreaDaModello.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnCreaDaModello.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCreaDaModello.Name = "btnCreaDaModello"
        Me.btnCreaDaModello.Size = New System.Drawing.Size(113, 36)
        Me.btnCreaDaModello.Text = "Crea da modello"
        Me.btnCreaDaModello.Visible = False
        '
        'btnAllega
        '
        Me.btnAllega.Image = My.Resources.Resources.frmVDocumenti
        Me.btnAllega.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnAllega.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAllega.Name = "btnAllega"
        Me.btnAllega.Size = New System.Drawing.Size(72, 36)
        Me.btnAllega.Text = "Allega"
        '
        'btnRinomina
        '
        Me.btnRinomina.Image = My.Resources.Resources.frmVRinomina
        Me.btnRinomina.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRinomina.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRinomina.Name = "btnRinomina"
        Me.btnRinomina.Size = New System.Drawing.Size(86, 36)
        Me.btnRinomina.Text = "Rinomina"
        '
        'btnScarica
        '
        Me.btnScarica.Image = My.Resources.Resources.frmVScarica
        Me.btnScarica.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnScarica.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnScarica.Name = "btnScarica"
        Me.btnScarica.Size = New System.Drawing.Size(77, 36)
        Me.btnScarica.Text = "Scarica"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 39)
        '
        'fsw
        '
        Me.fsw.EnableRaisingEvents = True
        Me.fsw.NotifyFilter = CType(System.IO.NotifyFilters.FileName, System.IO.NotifyFilters)
        Me.fsw.SynchronizingObject = Me
        '
        'frmVDocumenti
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(721, 496)
        Me.Controls.Add(Me.dgvControl)
        Me.Controls.Add(Me.pnl)
        Me.Controls.Add(Me.sts)
        Me.Controls.Add(Me.mnu)
        Me.Name = "frmVDocumenti"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Elenco documenti"
        CType(Me.dgvControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnu.ResumeLayout(False)
        Me.mnu.PerformLayout()
        CType(Me.fsw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents sts As nsClient.stsStatusVista
    Public WithEvents pnl As nsClient.pnlFilterVista
    Public WithEvents dgvControl As nsControls.ndGriglia
    Public WithEvents mnu As nsClient.tlsMenuVista
    Protected WithEvents btnCreaDaModello As System.Windows.Forms.ToolStripButton
    Protected WithEvents btnAllega As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents ofd As System.Windows.Forms.OpenFileDialog
    Protected Friend WithEvents btnApri As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents btnRinomina As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents btnScarica As System.Windows.Forms.ToolStripButton
    Friend WithEvents sfd As System.Windows.Forms.SaveFileDialog
    Friend WithEvents fsw As System.IO.FileSystemWatcher
End Class
