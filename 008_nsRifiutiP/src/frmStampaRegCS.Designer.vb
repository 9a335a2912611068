<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStampaRegCS
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
    Me.btnStampa = New System.Windows.Forms.ToolStripButton()
    Me.btnAnnulla = New System.Windows.Forms.ToolStripButton()
    Me.optOpNuove = New System.Windows.Forms.RadioButton()
    Me.finoAl = New nsControls.ndTextBox()
    Me.anno = New nsControls.ndTextBox()
    Me.optDaA = New System.Windows.Forms.RadioButton()
    Me.daN = New nsControls.ndTextBox()
    Me.aN = New nsControls.ndTextBox()
    Me.GroupBox1 = New System.Windows.Forms.GroupBox()
    Me.optBasso = New System.Windows.Forms.RadioButton()
    Me.optMedio = New System.Windows.Forms.RadioButton()
    Me.optAlto = New System.Windows.Forms.RadioButton()
    Me.ToolStrip1.SuspendLayout()
    Me.GroupBox1.SuspendLayout()
    Me.SuspendLayout()
    '
    'ToolStrip1
    '
    Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnStampa, Me.btnAnnulla})
    Me.ToolStrip1.Location = New System.Drawing.Point(0, 180)
    Me.ToolStrip1.Name = "ToolStrip1"
    Me.ToolStrip1.Size = New System.Drawing.Size(627, 39)
    Me.ToolStrip1.TabIndex = 2
    Me.ToolStrip1.Text = "ToolStrip1"
    '
    'btnStampa
    '
    Me.btnStampa.Image = My.Resources.Resources.frmVStampa
    Me.btnStampa.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.btnStampa.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.btnStampa.Name = "btnStampa"
    Me.btnStampa.Size = New System.Drawing.Size(79, 36)
    Me.btnStampa.Text = "Stampa"
    '
    'btnAnnulla
    '
    Me.btnAnnulla.Image = My.Resources.Resources.frmMAnnulla
    Me.btnAnnulla.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
    Me.btnAnnulla.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.btnAnnulla.Name = "btnAnnulla"
    Me.btnAnnulla.Size = New System.Drawing.Size(75, 36)
    Me.btnAnnulla.Text = "Annulla"
    '
    'optOpNuove
    '
    Me.optOpNuove.AutoSize = True
    Me.optOpNuove.Checked = True
    Me.optOpNuove.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.optOpNuove.Location = New System.Drawing.Point(12, 45)
    Me.optOpNuove.Name = "optOpNuove"
    Me.optOpNuove.Size = New System.Drawing.Size(438, 17)
    Me.optOpNuove.TabIndex = 1
    Me.optOpNuove.TabStop = True
    Me.optOpNuove.Text = "Stampa operazioni nuove (operazioni che non sono mai state stampate)"
    Me.optOpNuove.UseVisualStyleBackColor = True
    '
    'finoAl
    '
    Me.finoAl.BackColor = System.Drawing.Color.Transparent
    Me.finoAl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.finoAl.Location = New System.Drawing.Point(451, 42)
    Me.finoAl.Name = "finoAl"
    Me.finoAl.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
    Me.finoAl.ndLblText = "fino al"
    Me.finoAl.ndLblWidth = 50
    Me.finoAl.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
    Me.finoAl.Size = New System.Drawing.Size(164, 20)
    Me.finoAl.TabIndex = 2
    '
    'anno
    '
    Me.anno.BackColor = System.Drawing.Color.Transparent
    Me.anno.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.anno.Location = New System.Drawing.Point(230, 7)
    Me.anno.Name = "anno"
    Me.anno.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
    Me.anno.ndLblText = "Anno"
    Me.anno.ndLblWidth = 40
    Me.anno.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
    Me.anno.Size = New System.Drawing.Size(135, 20)
    Me.anno.TabIndex = 0
    '
    'optDaA
    '
    Me.optDaA.AutoSize = True
    Me.optDaA.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.optDaA.Location = New System.Drawing.Point(12, 71)
    Me.optDaA.Name = "optDaA"
    Me.optDaA.Size = New System.Drawing.Size(221, 17)
    Me.optDaA.TabIndex = 3
    Me.optDaA.Text = "Stampa nuovamente le operazioni"
    Me.optDaA.UseVisualStyleBackColor = True
    '
    'daN
    '
    Me.daN.BackColor = System.Drawing.Color.Transparent
    Me.daN.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.daN.Location = New System.Drawing.Point(239, 68)
    Me.daN.Name = "daN"
    Me.daN.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
    Me.daN.ndLblText = "dalla N."
    Me.daN.ndLblWidth = 55
    Me.daN.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
    Me.daN.Size = New System.Drawing.Size(126, 20)
    Me.daN.TabIndex = 4
    '
    'aN
    '
    Me.aN.BackColor = System.Drawing.Color.Transparent
    Me.aN.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.aN.Location = New System.Drawing.Point(371, 68)
    Me.aN.Name = "aN"
    Me.aN.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
    Me.aN.ndLblText = "alla N."
    Me.aN.ndLblWidth = 55
    Me.aN.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
    Me.aN.Size = New System.Drawing.Size(126, 20)
    Me.aN.TabIndex = 5
    '
    'GroupBox1
    '
    Me.GroupBox1.Controls.Add(Me.optBasso)
    Me.GroupBox1.Controls.Add(Me.optMedio)
    Me.GroupBox1.Controls.Add(Me.optAlto)
    Me.GroupBox1.Location = New System.Drawing.Point(12, 119)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(221, 49)
    Me.GroupBox1.TabIndex = 6
    Me.GroupBox1.TabStop = False
    Me.GroupBox1.Text = "Posizione in stampa"
    '
    'optBasso
    '
    Me.optBasso.AutoSize = True
    Me.optBasso.Location = New System.Drawing.Point(146, 19)
    Me.optBasso.Name = "optBasso"
    Me.optBasso.Size = New System.Drawing.Size(64, 17)
    Me.optBasso.TabIndex = 2
    Me.optBasso.Text = "in basso"
    Me.optBasso.UseVisualStyleBackColor = True
    '
    'optMedio
    '
    Me.optMedio.AutoSize = True
    Me.optMedio.Location = New System.Drawing.Point(83, 19)
    Me.optMedio.Name = "optMedio"
    Me.optMedio.Size = New System.Drawing.Size(57, 17)
    Me.optMedio.TabIndex = 1
    Me.optMedio.Text = "a metà"
    Me.optMedio.UseVisualStyleBackColor = True
    '
    'optAlto
    '
    Me.optAlto.AutoSize = True
    Me.optAlto.Checked = True
    Me.optAlto.Location = New System.Drawing.Point(24, 19)
    Me.optAlto.Name = "optAlto"
    Me.optAlto.Size = New System.Drawing.Size(53, 17)
    Me.optAlto.TabIndex = 0
    Me.optAlto.TabStop = True
    Me.optAlto.Text = "in alto"
    Me.optAlto.UseVisualStyleBackColor = True
    '
    'frmStampaRegCS
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.WhiteSmoke
    Me.ClientSize = New System.Drawing.Size(627, 219)
    Me.Controls.Add(Me.GroupBox1)
    Me.Controls.Add(Me.aN)
    Me.Controls.Add(Me.daN)
    Me.Controls.Add(Me.optDaA)
    Me.Controls.Add(Me.anno)
    Me.Controls.Add(Me.finoAl)
    Me.Controls.Add(Me.optOpNuove)
    Me.Controls.Add(Me.ToolStrip1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.MaximizeBox = False
    Me.Name = "frmStampaRegCS"
    Me.ShowIcon = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Stampa registro carico/scarico"
    Me.ToolStrip1.ResumeLayout(False)
    Me.ToolStrip1.PerformLayout()
    Me.GroupBox1.ResumeLayout(False)
    Me.GroupBox1.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
  Friend WithEvents btnStampa As System.Windows.Forms.ToolStripButton
  Friend WithEvents btnAnnulla As System.Windows.Forms.ToolStripButton
  Friend WithEvents optOpNuove As System.Windows.Forms.RadioButton
  Friend WithEvents finoAl As nsControls.ndTextBox
  Friend WithEvents anno As nsControls.ndTextBox
  Friend WithEvents optDaA As System.Windows.Forms.RadioButton
  Friend WithEvents daN As nsControls.ndTextBox
  Friend WithEvents aN As nsControls.ndTextBox
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents optBasso As System.Windows.Forms.RadioButton
  Friend WithEvents optMedio As System.Windows.Forms.RadioButton
  Friend WithEvents optAlto As System.Windows.Forms.RadioButton
End Class
