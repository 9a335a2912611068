<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmModelloAvvio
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
	'Non modificarla mediante l'editor del codice.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.tmrAvvio = New System.Windows.Forms.Timer(Me.components)
		Me.mnuPrg = New System.Windows.Forms.MenuStrip
		Me.mnuListe = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuNascondi = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuUtenti = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuDb = New System.Windows.Forms.ToolStripMenuItem
		Me.btnCheckDbName = New System.Windows.Forms.ToolStripMenuItem
		Me.btnCheckDbValue = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFinestre = New nsControls.menuStripExt
		Me.ModelliToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSincronizzaCartellaModelli = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuPrg.SuspendLayout()
		Me.SuspendLayout()
		'
		'tmrAvvio
		'
		Me.tmrAvvio.Interval = 1
		'
		'mnuPrg
		'
		Me.mnuPrg.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuListe, Me.mnuNascondi, Me.mnuUtenti, Me.mnuDb, Me.ModelliToolStripMenuItem})
		Me.mnuPrg.Location = New System.Drawing.Point(0, 0)
		Me.mnuPrg.Name = "mnuPrg"
		Me.mnuPrg.Size = New System.Drawing.Size(992, 24)
		Me.mnuPrg.TabIndex = 1
		Me.mnuPrg.Text = "MenuStrip1"
		Me.mnuPrg.Visible = False
		'
		'mnuListe
		'
		Me.mnuListe.Name = "mnuListe"
		Me.mnuListe.Size = New System.Drawing.Size(41, 20)
		Me.mnuListe.Text = "Liste"
		'
		'mnuNascondi
		'
		Me.mnuNascondi.Name = "mnuNascondi"
		Me.mnuNascondi.Size = New System.Drawing.Size(62, 20)
		Me.mnuNascondi.Text = "Nascondi"
		'
		'mnuUtenti
		'
		Me.mnuUtenti.Name = "mnuUtenti"
		Me.mnuUtenti.Size = New System.Drawing.Size(48, 20)
		Me.mnuUtenti.Text = "Utenti"
		'
		'mnuDb
		'
		Me.mnuDb.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCheckDbName, Me.btnCheckDbValue})
		Me.mnuDb.Name = "mnuDb"
		Me.mnuDb.Size = New System.Drawing.Size(32, 20)
		Me.mnuDb.Text = "DB"
		'
		'btnCheckDbName
		'
		Me.btnCheckDbName.Name = "btnCheckDbName"
		Me.btnCheckDbName.Size = New System.Drawing.Size(152, 22)
		Me.btnCheckDbName.Text = "Check Name"
		'
		'btnCheckDbValue
		'
		Me.btnCheckDbValue.Name = "btnCheckDbValue"
		Me.btnCheckDbValue.Size = New System.Drawing.Size(152, 22)
		Me.btnCheckDbValue.Text = "Check Value"
		'
		'mnuFinestre
		'
		Me.mnuFinestre.AllowItemReorder = True
		Me.mnuFinestre.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
		Me.mnuFinestre.Location = New System.Drawing.Point(0, 0)
		Me.mnuFinestre.Name = "mnuFinestre"
		Me.mnuFinestre.Size = New System.Drawing.Size(992, 23)
		Me.mnuFinestre.TabIndex = 3
		Me.mnuFinestre.Text = "MenuStrip1"
		Me.mnuFinestre.Visible = False
		'
		'ModelliToolStripMenuItem
		'
		Me.ModelliToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSincronizzaCartellaModelli})
		Me.ModelliToolStripMenuItem.Name = "ModelliToolStripMenuItem"
		Me.ModelliToolStripMenuItem.Size = New System.Drawing.Size(51, 20)
		Me.ModelliToolStripMenuItem.Text = "Modelli"
		'
		'mnuSincronizzaCartellaModelli
		'
		Me.mnuSincronizzaCartellaModelli.Name = "mnuSincronizzaCartellaModelli"
		Me.mnuSincronizzaCartellaModelli.Size = New System.Drawing.Size(165, 22)
		Me.mnuSincronizzaCartellaModelli.Text = "Sincronizza cartella"
		'
		'frmModelloAvvio
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.LightGray
		Me.ClientSize = New System.Drawing.Size(992, 686)
		Me.Controls.Add(Me.mnuPrg)
		Me.Controls.Add(Me.mnuFinestre)
		Me.IsMdiContainer = True
		Me.MainMenuStrip = Me.mnuPrg
		Me.Name = "frmModelloAvvio"
		Me.Text = "Avvio"
		Me.mnuPrg.ResumeLayout(False)
		Me.mnuPrg.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents tmrAvvio As System.Windows.Forms.Timer
	Friend WithEvents mnuListe As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuNascondi As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuUtenti As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuDb As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents btnCheckDbName As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents btnCheckDbValue As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuPrg As System.Windows.Forms.MenuStrip
	Public WithEvents mnuFinestre As nsControls.menuStripExt
	Friend WithEvents ModelliToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSincronizzaCartellaModelli As System.Windows.Forms.ToolStripMenuItem
End Class
