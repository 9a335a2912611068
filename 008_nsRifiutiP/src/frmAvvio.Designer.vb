<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAvvio
    Inherits nsClient.frmModelloAvvio

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAvvio))
        Me.NdMenuStrip1 = New nsControls.menuStripExt
        Me.btnAziende = New System.Windows.Forms.ToolStripMenuItem
        Me.btnCaricoScarico = New System.Windows.Forms.ToolStripMenuItem
        Me.btnDdt = New System.Windows.Forms.ToolStripMenuItem
        Me.btnMUD = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAmministrazione = New System.Windows.Forms.ToolStripMenuItem
        Me.btnUsers = New System.Windows.Forms.ToolStripMenuItem
        Me.btnDatiAzienda = New System.Windows.Forms.ToolStripMenuItem
        Me.btnAnnullaStampaRegistro = New System.Windows.Forms.ToolStripMenuItem
        Me.btnInfo = New System.Windows.Forms.ToolStripMenuItem
        Me.NdMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'NdMenuStrip1
        '
        Me.NdMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAziende, Me.btnCaricoScarico, Me.btnDdt, Me.btnMUD, Me.mnuAmministrazione, Me.btnInfo})
        Me.NdMenuStrip1.Location = New System.Drawing.Point(0, 28)
        Me.NdMenuStrip1.Name = "NdMenuStrip1"
        Me.NdMenuStrip1.Size = New System.Drawing.Size(992, 40)
        Me.NdMenuStrip1.TabIndex = 4
        Me.NdMenuStrip1.Text = "NdMenuStrip1"
        '
        'btnAziende
        '
        Me.btnAziende.Image = My.Resources.Resources.frmVApri
        Me.btnAziende.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnAziende.Name = "btnAziende"
        Me.btnAziende.Size = New System.Drawing.Size(89, 36)
        Me.btnAziende.Text = "Aziende"
        '
        'btnCaricoScarico
        '
        Me.btnCaricoScarico.Image = My.Resources.Resources.CaricoScarico
        Me.btnCaricoScarico.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnCaricoScarico.Name = "btnCaricoScarico"
        Me.btnCaricoScarico.Size = New System.Drawing.Size(125, 36)
        Me.btnCaricoScarico.Text = "Carico / Scarico"
        '
        'btnDdt
        '
        Me.btnDdt.Image = My.Resources.Resources.ddt
        Me.btnDdt.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnDdt.Name = "btnDdt"
        Me.btnDdt.Size = New System.Drawing.Size(71, 36)
        Me.btnDdt.Text = "DDT"
        '
        'btnMUD
        '
        Me.btnMUD.Image = My.Resources.Resources.Icona
        Me.btnMUD.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnMUD.Name = "btnMUD"
        Me.btnMUD.Size = New System.Drawing.Size(73, 36)
        Me.btnMUD.Text = "MUD"
        '
        'mnuAmministrazione
        '
        Me.mnuAmministrazione.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnUsers, Me.btnDatiAzienda, Me.btnAnnullaStampaRegistro})
        Me.mnuAmministrazione.Image = My.Resources.Resources.Amministrazione
        Me.mnuAmministrazione.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuAmministrazione.Name = "mnuAmministrazione"
        Me.mnuAmministrazione.Size = New System.Drawing.Size(128, 36)
        Me.mnuAmministrazione.Text = "Amministrazione"
        '
        'btnUsers
        '
        Me.btnUsers.Name = "btnUsers"
        Me.btnUsers.Size = New System.Drawing.Size(187, 22)
        Me.btnUsers.Text = "Utenti"
        '
        'btnDatiAzienda
        '
        Me.btnDatiAzienda.Name = "btnDatiAzienda"
        Me.btnDatiAzienda.Size = New System.Drawing.Size(187, 22)
        Me.btnDatiAzienda.Text = "Dati azienda"
        '
        'btnAnnullaStampaRegistro
        '
        Me.btnAnnullaStampaRegistro.Name = "btnAnnullaStampaRegistro"
        Me.btnAnnullaStampaRegistro.Size = New System.Drawing.Size(187, 22)
        Me.btnAnnullaStampaRegistro.Text = "Annulla stampa registro"
        '
        'btnInfo
        '
        Me.btnInfo.Image = My.Resources.Resources._59
        Me.btnInfo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.Size = New System.Drawing.Size(110, 36)
        Me.btnInfo.Text = "Informazioni"
        '
        'frmAvvio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(992, 686)
        Me.Controls.Add(Me.NdMenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.NdMenuStrip1
        Me.Name = "frmAvvio"
        Me.Text = "Gestione rifiuti (produttori)"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Controls.SetChildIndex(Me.NdMenuStrip1, 0)
        Me.NdMenuStrip1.ResumeLayout(False)
        Me.NdMenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NdMenuStrip1 As nsControls.menuStripExt
    Friend WithEvents mnuAmministrazione As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnUsers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnAziende As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCaricoScarico As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDatiAzienda As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnAnnullaStampaRegistro As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnMUD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDdt As System.Windows.Forms.ToolStripMenuItem

End Class
