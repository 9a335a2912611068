<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMChangePassword
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.statusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.oldPassword = New nsControls.ndTextBox()
        Me.newPassword1 = New nsControls.ndTextBox()
        Me.newPassword2 = New nsControls.ndTextBox()
        Me.tlsMenu = New nsControls.toolStripExt()
        Me.bttSalva = New System.Windows.Forms.ToolStripButton()
        Me.bttAnnulla = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1.SuspendLayout()
        Me.tlsMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.BackColor = System.Drawing.Color.Lavender
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 99)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(423, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'statusLabel
        '
        Me.statusLabel.Name = "statusLabel"
        Me.statusLabel.Size = New System.Drawing.Size(16, 17)
        Me.statusLabel.Text = "   "
        '
        'oldPassword
        '
        Me.oldPassword.BackColor = System.Drawing.Color.Transparent
        Me.oldPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.oldPassword.Location = New System.Drawing.Point(0, 12)
        Me.oldPassword.Name = "oldPassword"
        Me.oldPassword.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.oldPassword.ndLblText = "Vecchia password"
        Me.oldPassword.ndNegaLettura = True
        Me.oldPassword.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.oldPassword.Size = New System.Drawing.Size(423, 20)
        Me.oldPassword.TabIndex = 1
        '
        'newPassword1
        '
        Me.newPassword1.BackColor = System.Drawing.Color.Transparent
        Me.newPassword1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.newPassword1.Location = New System.Drawing.Point(0, 38)
        Me.newPassword1.Name = "newPassword1"
        Me.newPassword1.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.newPassword1.ndLblText = "Nuova password"
        Me.newPassword1.ndNegaLettura = True
        Me.newPassword1.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.newPassword1.Size = New System.Drawing.Size(423, 20)
        Me.newPassword1.TabIndex = 2
        '
        'newPassword2
        '
        Me.newPassword2.BackColor = System.Drawing.Color.Transparent
        Me.newPassword2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.newPassword2.Location = New System.Drawing.Point(0, 64)
        Me.newPassword2.Name = "newPassword2"
        Me.newPassword2.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.newPassword2.ndLblText = "Ripeti nuova password"
        Me.newPassword2.ndNegaLettura = True
        Me.newPassword2.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.newPassword2.Size = New System.Drawing.Size(423, 20)
        Me.newPassword2.TabIndex = 3
        '
        'tlsMenu
        '
        Me.tlsMenu.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tlsMenu.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tlsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.bttSalva, Me.bttAnnulla})
        Me.tlsMenu.Location = New System.Drawing.Point(0, 121)
        Me.tlsMenu.Name = "tlsMenu"
        Me.tlsMenu.Size = New System.Drawing.Size(423, 39)
        Me.tlsMenu.TabIndex = 4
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
        'frmMChangePassword
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(423, 160)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.tlsMenu)
        Me.Controls.Add(Me.newPassword2)
        Me.Controls.Add(Me.newPassword1)
        Me.Controls.Add(Me.oldPassword)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMChangePassword"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cambio password"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.tlsMenu.ResumeLayout(False)
        Me.tlsMenu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents statusLabel As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents oldPassword As nsControls.ndTextBox
    Protected Friend WithEvents newPassword1 As nsControls.ndTextBox
    Protected Friend WithEvents newPassword2 As nsControls.ndTextBox
    Public WithEvents tlsMenu As nsControls.toolStripExt
    Public WithEvents bttSalva As System.Windows.Forms.ToolStripButton
    Public WithEvents bttAnnulla As System.Windows.Forms.ToolStripButton
End Class
