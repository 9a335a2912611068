<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMDdt
    Inherits frmModelloMod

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
        Me.id_Aziende__Des = New nsControls.ndTextBox
        Me.tabIndirizzi = New System.Windows.Forms.TabControl
        Me.destinatario = New System.Windows.Forms.TabPage
        Me.desPartitaIva = New nsControls.ndTextBox
        Me.desCodiceFiscale = New nsControls.ndTextBox
        Me.grpDestinazione = New System.Windows.Forms.GroupBox
        Me.desNCivico = New nsControls.ndTextBox
        Me.desProvincia = New nsControls.ndTextBox
        Me.desComune = New nsControls.ndTextBox
        Me.desCAP = New nsControls.ndTextBox
        Me.desIndirizzo = New nsControls.ndTextBox
        Me.desRagioneSociale = New nsControls.ndTextBox
        Me.trasportatore = New System.Windows.Forms.TabPage
        Me.traPartitaIva = New nsControls.ndTextBox
        Me.traCodiceFiscale = New nsControls.ndTextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.traNCivico = New nsControls.ndTextBox
        Me.traProvincia = New nsControls.ndTextBox
        Me.traComune = New nsControls.ndTextBox
        Me.traCAP = New nsControls.ndTextBox
        Me.traIndirizzo = New nsControls.ndTextBox
        Me.traRagioneSociale = New nsControls.ndTextBox
        Me.id_Aziende__Tra = New nsControls.ndTextBox
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.NdTextBox1 = New nsControls.ndTextBox
        Me.NdTextBox2 = New nsControls.ndTextBox
        Me.NdTextBox3 = New nsControls.ndTextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.NdTextBox4 = New nsControls.ndTextBox
        Me.NdTextBox5 = New nsControls.ndTextBox
        Me.NdTextBox6 = New nsControls.ndTextBox
        Me.NdTextBox7 = New nsControls.ndTextBox
        Me.NdTextBox8 = New nsControls.ndTextBox
        Me.NdTextBox9 = New nsControls.ndTextBox
        Me.NdTextBox10 = New nsControls.ndTextBox
        Me.NdTextBox11 = New nsControls.ndTextBox
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.NdTextBox12 = New nsControls.ndTextBox
        Me.NdTextBox13 = New nsControls.ndTextBox
        Me.NdTextBox14 = New nsControls.ndTextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.NdTextBox15 = New nsControls.ndTextBox
        Me.NdTextBox16 = New nsControls.ndTextBox
        Me.NdTextBox17 = New nsControls.ndTextBox
        Me.NdTextBox18 = New nsControls.ndTextBox
        Me.NdTextBox19 = New nsControls.ndTextBox
        Me.NdTextBox20 = New nsControls.ndTextBox
        Me.NdTextBox21 = New nsControls.ndTextBox
        Me.NdTextBox22 = New nsControls.ndTextBox
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.protocollo = New nsControls.ndTextBox
        Me.data = New nsControls.ndTextBox
        Me.luogoCompilazione = New nsControls.ndTextBox
        Me.dataCompilazione = New nsControls.ndTextBox
        Me.mezzoTarga = New nsControls.ndTextBox
        Me.ls_trasportoACuraDi = New nsControls.ndComboBox
        Me.ls_causaleTrasporto = New nsControls.ndComboBox
        Me.note = New nsControls.ndTextBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.ddt_articoli = New nsControls.ndGrigliaMolti
        Me.tabIndirizzi.SuspendLayout()
        Me.destinatario.SuspendLayout()
        Me.grpDestinazione.SuspendLayout()
        Me.trasportatore.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.ddt_articoli, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'id_Aziende__Des
        '
        Me.id_Aziende__Des.BackColor = System.Drawing.Color.Transparent
        Me.id_Aziende__Des.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.id_Aziende__Des.Location = New System.Drawing.Point(12, 64)
        Me.id_Aziende__Des.Name = "id_Aziende__Des"
        Me.id_Aziende__Des.ndDigitazioneConsentita = False
        Me.id_Aziende__Des.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.id_Aziende__Des.ndLblText = "Destinatario"
        Me.id_Aziende__Des.ndLblWidth = 140
        Me.id_Aziende__Des.ndSfoglia = True
        Me.id_Aziende__Des.Size = New System.Drawing.Size(337, 20)
        Me.id_Aziende__Des.TabIndex = 2
        '
        'tabIndirizzi
        '
        Me.tabIndirizzi.Controls.Add(Me.destinatario)
        Me.tabIndirizzi.Controls.Add(Me.trasportatore)
        Me.tabIndirizzi.Location = New System.Drawing.Point(355, 12)
        Me.tabIndirizzi.Name = "tabIndirizzi"
        Me.tabIndirizzi.SelectedIndex = 0
        Me.tabIndirizzi.Size = New System.Drawing.Size(521, 230)
        Me.tabIndirizzi.TabIndex = 10
        Me.tabIndirizzi.TabStop = False
        '
        'destinatario
        '
        Me.destinatario.BackColor = System.Drawing.Color.White
        Me.destinatario.Controls.Add(Me.desPartitaIva)
        Me.destinatario.Controls.Add(Me.desCodiceFiscale)
        Me.destinatario.Controls.Add(Me.grpDestinazione)
        Me.destinatario.Controls.Add(Me.desRagioneSociale)
        Me.destinatario.Location = New System.Drawing.Point(4, 22)
        Me.destinatario.Name = "destinatario"
        Me.destinatario.Padding = New System.Windows.Forms.Padding(3)
        Me.destinatario.Size = New System.Drawing.Size(513, 204)
        Me.destinatario.TabIndex = 0
        Me.destinatario.Text = "Dati Destinatario"
        Me.destinatario.UseVisualStyleBackColor = True
        '
        'desPartitaIva
        '
        Me.desPartitaIva.BackColor = System.Drawing.Color.Transparent
        Me.desPartitaIva.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.desPartitaIva.Location = New System.Drawing.Point(7, 60)
        Me.desPartitaIva.Name = "desPartitaIva"
        Me.desPartitaIva.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.desPartitaIva.ndLblText = "Partita IVA"
        Me.desPartitaIva.Size = New System.Drawing.Size(485, 20)
        Me.desPartitaIva.TabIndex = 2
        '
        'desCodiceFiscale
        '
        Me.desCodiceFiscale.BackColor = System.Drawing.Color.Transparent
        Me.desCodiceFiscale.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.desCodiceFiscale.Location = New System.Drawing.Point(6, 34)
        Me.desCodiceFiscale.Name = "desCodiceFiscale"
        Me.desCodiceFiscale.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.desCodiceFiscale.ndLblText = "Codice fiscale"
        Me.desCodiceFiscale.Size = New System.Drawing.Size(485, 20)
        Me.desCodiceFiscale.TabIndex = 1
        '
        'grpDestinazione
        '
        Me.grpDestinazione.Controls.Add(Me.desNCivico)
        Me.grpDestinazione.Controls.Add(Me.desProvincia)
        Me.grpDestinazione.Controls.Add(Me.desComune)
        Me.grpDestinazione.Controls.Add(Me.desCAP)
        Me.grpDestinazione.Controls.Add(Me.desIndirizzo)
        Me.grpDestinazione.Location = New System.Drawing.Point(6, 90)
        Me.grpDestinazione.Name = "grpDestinazione"
        Me.grpDestinazione.Size = New System.Drawing.Size(494, 103)
        Me.grpDestinazione.TabIndex = 3
        Me.grpDestinazione.TabStop = False
        Me.grpDestinazione.Text = "Luogo di destinazione"
        '
        'desNCivico
        '
        Me.desNCivico.BackColor = System.Drawing.Color.Transparent
        Me.desNCivico.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.desNCivico.Location = New System.Drawing.Point(380, 49)
        Me.desNCivico.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.desNCivico.Name = "desNCivico"
        Me.desNCivico.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.desNCivico.ndLblText = "Num."
        Me.desNCivico.ndLblWidth = 40
        Me.desNCivico.Size = New System.Drawing.Size(106, 20)
        Me.desNCivico.TabIndex = 4
        '
        'desProvincia
        '
        Me.desProvincia.BackColor = System.Drawing.Color.Transparent
        Me.desProvincia.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.desProvincia.Location = New System.Drawing.Point(380, 23)
        Me.desProvincia.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.desProvincia.Name = "desProvincia"
        Me.desProvincia.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.desProvincia.ndLblText = "Prov."
        Me.desProvincia.ndLblWidth = 40
        Me.desProvincia.Size = New System.Drawing.Size(106, 20)
        Me.desProvincia.TabIndex = 2
        '
        'desComune
        '
        Me.desComune.BackColor = System.Drawing.Color.Transparent
        Me.desComune.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.desComune.Location = New System.Drawing.Point(148, 23)
        Me.desComune.Name = "desComune"
        Me.desComune.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.desComune.ndLblText = "Comune"
        Me.desComune.ndLblWidth = 60
        Me.desComune.Size = New System.Drawing.Size(217, 20)
        Me.desComune.TabIndex = 1
        '
        'desCAP
        '
        Me.desCAP.BackColor = System.Drawing.Color.Transparent
        Me.desCAP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.desCAP.Location = New System.Drawing.Point(6, 23)
        Me.desCAP.Name = "desCAP"
        Me.desCAP.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.desCAP.ndLblText = "CAP"
        Me.desCAP.ndLblWidth = 60
        Me.desCAP.ndSfoglia = True
        Me.desCAP.Size = New System.Drawing.Size(136, 20)
        Me.desCAP.TabIndex = 0
        '
        'desIndirizzo
        '
        Me.desIndirizzo.BackColor = System.Drawing.Color.Transparent
        Me.desIndirizzo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.desIndirizzo.Location = New System.Drawing.Point(6, 49)
        Me.desIndirizzo.Name = "desIndirizzo"
        Me.desIndirizzo.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.desIndirizzo.ndLblText = "Indirizzo"
        Me.desIndirizzo.ndLblWidth = 60
        Me.desIndirizzo.Size = New System.Drawing.Size(359, 20)
        Me.desIndirizzo.TabIndex = 3
        '
        'desRagioneSociale
        '
        Me.desRagioneSociale.BackColor = System.Drawing.Color.Transparent
        Me.desRagioneSociale.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.desRagioneSociale.Location = New System.Drawing.Point(6, 6)
        Me.desRagioneSociale.Name = "desRagioneSociale"
        Me.desRagioneSociale.ndDigitazioneConsentita = False
        Me.desRagioneSociale.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.desRagioneSociale.ndLblText = "Ragione sociale"
        Me.desRagioneSociale.Size = New System.Drawing.Size(486, 20)
        Me.desRagioneSociale.TabIndex = 0
        Me.desRagioneSociale.TabStop = False
        '
        'trasportatore
        '
        Me.trasportatore.BackColor = System.Drawing.Color.White
        Me.trasportatore.Controls.Add(Me.traPartitaIva)
        Me.trasportatore.Controls.Add(Me.traCodiceFiscale)
        Me.trasportatore.Controls.Add(Me.GroupBox1)
        Me.trasportatore.Controls.Add(Me.traRagioneSociale)
        Me.trasportatore.Location = New System.Drawing.Point(4, 22)
        Me.trasportatore.Name = "trasportatore"
        Me.trasportatore.Padding = New System.Windows.Forms.Padding(3)
        Me.trasportatore.Size = New System.Drawing.Size(513, 204)
        Me.trasportatore.TabIndex = 1
        Me.trasportatore.Text = "Dati Vettore"
        Me.trasportatore.UseVisualStyleBackColor = True
        '
        'traPartitaIva
        '
        Me.traPartitaIva.BackColor = System.Drawing.Color.Transparent
        Me.traPartitaIva.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.traPartitaIva.Location = New System.Drawing.Point(7, 60)
        Me.traPartitaIva.Name = "traPartitaIva"
        Me.traPartitaIva.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.traPartitaIva.ndLblText = "Partita IVA"
        Me.traPartitaIva.Size = New System.Drawing.Size(485, 20)
        Me.traPartitaIva.TabIndex = 2
        '
        'traCodiceFiscale
        '
        Me.traCodiceFiscale.BackColor = System.Drawing.Color.Transparent
        Me.traCodiceFiscale.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.traCodiceFiscale.Location = New System.Drawing.Point(6, 34)
        Me.traCodiceFiscale.Name = "traCodiceFiscale"
        Me.traCodiceFiscale.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.traCodiceFiscale.ndLblText = "Codice fiscale"
        Me.traCodiceFiscale.Size = New System.Drawing.Size(486, 20)
        Me.traCodiceFiscale.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.traNCivico)
        Me.GroupBox1.Controls.Add(Me.traProvincia)
        Me.GroupBox1.Controls.Add(Me.traComune)
        Me.GroupBox1.Controls.Add(Me.traCAP)
        Me.GroupBox1.Controls.Add(Me.traIndirizzo)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 90)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(494, 103)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Sede legale"
        '
        'traNCivico
        '
        Me.traNCivico.BackColor = System.Drawing.Color.Transparent
        Me.traNCivico.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.traNCivico.Location = New System.Drawing.Point(380, 49)
        Me.traNCivico.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.traNCivico.Name = "traNCivico"
        Me.traNCivico.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.traNCivico.ndLblText = "Num."
        Me.traNCivico.ndLblWidth = 40
        Me.traNCivico.Size = New System.Drawing.Size(106, 20)
        Me.traNCivico.TabIndex = 4
        '
        'traProvincia
        '
        Me.traProvincia.BackColor = System.Drawing.Color.Transparent
        Me.traProvincia.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.traProvincia.Location = New System.Drawing.Point(380, 23)
        Me.traProvincia.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.traProvincia.Name = "traProvincia"
        Me.traProvincia.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.traProvincia.ndLblText = "Prov."
        Me.traProvincia.ndLblWidth = 40
        Me.traProvincia.Size = New System.Drawing.Size(106, 20)
        Me.traProvincia.TabIndex = 2
        '
        'traComune
        '
        Me.traComune.BackColor = System.Drawing.Color.Transparent
        Me.traComune.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.traComune.Location = New System.Drawing.Point(148, 23)
        Me.traComune.Name = "traComune"
        Me.traComune.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.traComune.ndLblText = "Comune"
        Me.traComune.ndLblWidth = 60
        Me.traComune.Size = New System.Drawing.Size(217, 20)
        Me.traComune.TabIndex = 1
        '
        'traCAP
        '
        Me.traCAP.BackColor = System.Drawing.Color.Transparent
        Me.traCAP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.traCAP.Location = New System.Drawing.Point(6, 23)
        Me.traCAP.Name = "traCAP"
        Me.traCAP.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.traCAP.ndLblText = "CAP"
        Me.traCAP.ndLblWidth = 60
        Me.traCAP.ndSfoglia = True
        Me.traCAP.Size = New System.Drawing.Size(136, 20)
        Me.traCAP.TabIndex = 0
        '
        'traIndirizzo
        '
        Me.traIndirizzo.BackColor = System.Drawing.Color.Transparent
        Me.traIndirizzo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.traIndirizzo.Location = New System.Drawing.Point(6, 49)
        Me.traIndirizzo.Name = "traIndirizzo"
        Me.traIndirizzo.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.traIndirizzo.ndLblText = "Indirizzo"
        Me.traIndirizzo.ndLblWidth = 60
        Me.traIndirizzo.Size = New System.Drawing.Size(359, 20)
        Me.traIndirizzo.TabIndex = 3
        '
        'traRagioneSociale
        '
        Me.traRagioneSociale.BackColor = System.Drawing.Color.Transparent
        Me.traRagioneSociale.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.traRagioneSociale.Location = New System.Drawing.Point(6, 6)
        Me.traRagioneSociale.Name = "traRagioneSociale"
        Me.traRagioneSociale.ndDigitazioneConsentita = False
        Me.traRagioneSociale.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.traRagioneSociale.ndLblText = "Ragione sociale"
        Me.traRagioneSociale.Size = New System.Drawing.Size(486, 20)
        Me.traRagioneSociale.TabIndex = 0
        Me.traRagioneSociale.TabStop = False
        '
        'id_Aziende__Tra
        '
        Me.id_Aziende__Tra.BackColor = System.Drawing.Color.Transparent
        Me.id_Aziende__Tra.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.id_Aziende__Tra.Location = New System.Drawing.Point(12, 222)
        Me.id_Aziende__Tra.Name = "id_Aziende__Tra"
        Me.id_Aziende__Tra.ndDigitazioneConsentita = False
        Me.id_Aziende__Tra.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.id_Aziende__Tra.ndLblText = "Vettore"
        Me.id_Aziende__Tra.ndLblWidth = 140
        Me.id_Aziende__Tra.ndSfoglia = True
        Me.id_Aziende__Tra.Size = New System.Drawing.Size(337, 20)
        Me.id_Aziende__Tra.TabIndex = 8
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.NdTextBox1)
        Me.TabPage4.Controls.Add(Me.NdTextBox2)
        Me.TabPage4.Controls.Add(Me.NdTextBox3)
        Me.TabPage4.Controls.Add(Me.GroupBox2)
        Me.TabPage4.Controls.Add(Me.NdTextBox11)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(557, 216)
        Me.TabPage4.TabIndex = 0
        Me.TabPage4.Text = "Dati Destinatario"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'NdTextBox1
        '
        Me.NdTextBox1.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox1.Location = New System.Drawing.Point(382, 62)
        Me.NdTextBox1.Name = "NdTextBox1"
        Me.NdTextBox1.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox1.ndLblText = "del"
        Me.NdTextBox1.ndLblWidth = 30
        Me.NdTextBox1.Size = New System.Drawing.Size(169, 20)
        Me.NdTextBox1.TabIndex = 3
        '
        'NdTextBox2
        '
        Me.NdTextBox2.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox2.Location = New System.Drawing.Point(6, 62)
        Me.NdTextBox2.Name = "NdTextBox2"
        Me.NdTextBox2.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox2.ndLblText = "N. Autorizzazione / Albo"
        Me.NdTextBox2.Size = New System.Drawing.Size(370, 20)
        Me.NdTextBox2.TabIndex = 2
        '
        'NdTextBox3
        '
        Me.NdTextBox3.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox3.Location = New System.Drawing.Point(6, 34)
        Me.NdTextBox3.Name = "NdTextBox3"
        Me.NdTextBox3.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox3.ndLblText = "Codice fiscale"
        Me.NdTextBox3.Size = New System.Drawing.Size(370, 20)
        Me.NdTextBox3.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.NdTextBox4)
        Me.GroupBox2.Controls.Add(Me.NdTextBox5)
        Me.GroupBox2.Controls.Add(Me.NdTextBox6)
        Me.GroupBox2.Controls.Add(Me.NdTextBox7)
        Me.GroupBox2.Controls.Add(Me.NdTextBox8)
        Me.GroupBox2.Controls.Add(Me.NdTextBox9)
        Me.GroupBox2.Controls.Add(Me.NdTextBox10)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 90)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(545, 116)
        Me.GroupBox2.TabIndex = 12
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Luogo di destinazione"
        '
        'NdTextBox4
        '
        Me.NdTextBox4.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox4.Location = New System.Drawing.Point(340, 83)
        Me.NdTextBox4.Name = "NdTextBox4"
        Me.NdTextBox4.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox4.ndLblText = "Istat provincia"
        Me.NdTextBox4.ndLblWidth = 90
        Me.NdTextBox4.Size = New System.Drawing.Size(202, 20)
        Me.NdTextBox4.TabIndex = 6
        '
        'NdTextBox5
        '
        Me.NdTextBox5.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox5.Location = New System.Drawing.Point(119, 83)
        Me.NdTextBox5.Name = "NdTextBox5"
        Me.NdTextBox5.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox5.ndLblText = "Istat comune"
        Me.NdTextBox5.ndLblWidth = 90
        Me.NdTextBox5.Size = New System.Drawing.Size(215, 20)
        Me.NdTextBox5.TabIndex = 5
        '
        'NdTextBox6
        '
        Me.NdTextBox6.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox6.Location = New System.Drawing.Point(436, 23)
        Me.NdTextBox6.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.NdTextBox6.Name = "NdTextBox6"
        Me.NdTextBox6.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox6.ndLblText = "Num."
        Me.NdTextBox6.ndLblWidth = 40
        Me.NdTextBox6.Size = New System.Drawing.Size(106, 20)
        Me.NdTextBox6.TabIndex = 1
        '
        'NdTextBox7
        '
        Me.NdTextBox7.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox7.Location = New System.Drawing.Point(436, 53)
        Me.NdTextBox7.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.NdTextBox7.Name = "NdTextBox7"
        Me.NdTextBox7.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox7.ndLblText = "Prov."
        Me.NdTextBox7.ndLblWidth = 40
        Me.NdTextBox7.Size = New System.Drawing.Size(106, 20)
        Me.NdTextBox7.TabIndex = 4
        '
        'NdTextBox8
        '
        Me.NdTextBox8.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox8.Location = New System.Drawing.Point(148, 53)
        Me.NdTextBox8.Name = "NdTextBox8"
        Me.NdTextBox8.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox8.ndLblText = "Comune"
        Me.NdTextBox8.ndLblWidth = 60
        Me.NdTextBox8.Size = New System.Drawing.Size(282, 20)
        Me.NdTextBox8.TabIndex = 3
        '
        'NdTextBox9
        '
        Me.NdTextBox9.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox9.Location = New System.Drawing.Point(6, 53)
        Me.NdTextBox9.Name = "NdTextBox9"
        Me.NdTextBox9.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox9.ndLblText = "CAP"
        Me.NdTextBox9.ndLblWidth = 60
        Me.NdTextBox9.ndSfoglia = True
        Me.NdTextBox9.Size = New System.Drawing.Size(136, 20)
        Me.NdTextBox9.TabIndex = 2
        '
        'NdTextBox10
        '
        Me.NdTextBox10.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox10.Location = New System.Drawing.Point(6, 23)
        Me.NdTextBox10.Name = "NdTextBox10"
        Me.NdTextBox10.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox10.ndLblText = "Indirizzo"
        Me.NdTextBox10.ndLblWidth = 60
        Me.NdTextBox10.Size = New System.Drawing.Size(424, 20)
        Me.NdTextBox10.TabIndex = 0
        '
        'NdTextBox11
        '
        Me.NdTextBox11.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox11.Location = New System.Drawing.Point(6, 6)
        Me.NdTextBox11.Name = "NdTextBox11"
        Me.NdTextBox11.ndDigitazioneConsentita = False
        Me.NdTextBox11.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox11.ndLblText = "Ragione sociale"
        Me.NdTextBox11.Size = New System.Drawing.Size(545, 20)
        Me.NdTextBox11.TabIndex = 0
        Me.NdTextBox11.TabStop = False
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.NdTextBox12)
        Me.TabPage5.Controls.Add(Me.NdTextBox13)
        Me.TabPage5.Controls.Add(Me.NdTextBox14)
        Me.TabPage5.Controls.Add(Me.GroupBox3)
        Me.TabPage5.Controls.Add(Me.NdTextBox22)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(557, 216)
        Me.TabPage5.TabIndex = 1
        Me.TabPage5.Text = "Dati Trasportatore"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'NdTextBox12
        '
        Me.NdTextBox12.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox12.Location = New System.Drawing.Point(382, 62)
        Me.NdTextBox12.Name = "NdTextBox12"
        Me.NdTextBox12.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox12.ndLblText = "del"
        Me.NdTextBox12.ndLblWidth = 30
        Me.NdTextBox12.Size = New System.Drawing.Size(169, 20)
        Me.NdTextBox12.TabIndex = 16
        '
        'NdTextBox13
        '
        Me.NdTextBox13.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox13.Location = New System.Drawing.Point(6, 62)
        Me.NdTextBox13.Name = "NdTextBox13"
        Me.NdTextBox13.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox13.ndLblText = "N. Autorizzazione / Albo"
        Me.NdTextBox13.Size = New System.Drawing.Size(370, 20)
        Me.NdTextBox13.TabIndex = 15
        '
        'NdTextBox14
        '
        Me.NdTextBox14.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox14.Location = New System.Drawing.Point(6, 34)
        Me.NdTextBox14.Name = "NdTextBox14"
        Me.NdTextBox14.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox14.ndLblText = "Codice fiscale"
        Me.NdTextBox14.Size = New System.Drawing.Size(370, 20)
        Me.NdTextBox14.TabIndex = 14
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.NdTextBox15)
        Me.GroupBox3.Controls.Add(Me.NdTextBox16)
        Me.GroupBox3.Controls.Add(Me.NdTextBox17)
        Me.GroupBox3.Controls.Add(Me.NdTextBox18)
        Me.GroupBox3.Controls.Add(Me.NdTextBox19)
        Me.GroupBox3.Controls.Add(Me.NdTextBox20)
        Me.GroupBox3.Controls.Add(Me.NdTextBox21)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 90)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(545, 116)
        Me.GroupBox3.TabIndex = 17
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Luogo di destinazione"
        '
        'NdTextBox15
        '
        Me.NdTextBox15.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox15.Location = New System.Drawing.Point(340, 83)
        Me.NdTextBox15.Name = "NdTextBox15"
        Me.NdTextBox15.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox15.ndLblText = "Istat provincia"
        Me.NdTextBox15.ndLblWidth = 90
        Me.NdTextBox15.Size = New System.Drawing.Size(202, 20)
        Me.NdTextBox15.TabIndex = 6
        '
        'NdTextBox16
        '
        Me.NdTextBox16.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox16.Location = New System.Drawing.Point(119, 83)
        Me.NdTextBox16.Name = "NdTextBox16"
        Me.NdTextBox16.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox16.ndLblText = "Istat comune"
        Me.NdTextBox16.ndLblWidth = 90
        Me.NdTextBox16.Size = New System.Drawing.Size(215, 20)
        Me.NdTextBox16.TabIndex = 5
        '
        'NdTextBox17
        '
        Me.NdTextBox17.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox17.Location = New System.Drawing.Point(436, 23)
        Me.NdTextBox17.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.NdTextBox17.Name = "NdTextBox17"
        Me.NdTextBox17.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox17.ndLblText = "Num."
        Me.NdTextBox17.ndLblWidth = 40
        Me.NdTextBox17.Size = New System.Drawing.Size(106, 20)
        Me.NdTextBox17.TabIndex = 1
        '
        'NdTextBox18
        '
        Me.NdTextBox18.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox18.Location = New System.Drawing.Point(436, 53)
        Me.NdTextBox18.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.NdTextBox18.Name = "NdTextBox18"
        Me.NdTextBox18.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox18.ndLblText = "Prov."
        Me.NdTextBox18.ndLblWidth = 40
        Me.NdTextBox18.Size = New System.Drawing.Size(106, 20)
        Me.NdTextBox18.TabIndex = 4
        '
        'NdTextBox19
        '
        Me.NdTextBox19.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox19.Location = New System.Drawing.Point(148, 53)
        Me.NdTextBox19.Name = "NdTextBox19"
        Me.NdTextBox19.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox19.ndLblText = "Comune"
        Me.NdTextBox19.ndLblWidth = 60
        Me.NdTextBox19.Size = New System.Drawing.Size(282, 20)
        Me.NdTextBox19.TabIndex = 3
        '
        'NdTextBox20
        '
        Me.NdTextBox20.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox20.Location = New System.Drawing.Point(6, 53)
        Me.NdTextBox20.Name = "NdTextBox20"
        Me.NdTextBox20.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox20.ndLblText = "CAP"
        Me.NdTextBox20.ndLblWidth = 60
        Me.NdTextBox20.ndSfoglia = True
        Me.NdTextBox20.Size = New System.Drawing.Size(136, 20)
        Me.NdTextBox20.TabIndex = 2
        '
        'NdTextBox21
        '
        Me.NdTextBox21.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox21.Location = New System.Drawing.Point(6, 23)
        Me.NdTextBox21.Name = "NdTextBox21"
        Me.NdTextBox21.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox21.ndLblText = "Indirizzo"
        Me.NdTextBox21.ndLblWidth = 60
        Me.NdTextBox21.Size = New System.Drawing.Size(424, 20)
        Me.NdTextBox21.TabIndex = 0
        '
        'NdTextBox22
        '
        Me.NdTextBox22.BackColor = System.Drawing.Color.Transparent
        Me.NdTextBox22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NdTextBox22.Location = New System.Drawing.Point(6, 6)
        Me.NdTextBox22.Name = "NdTextBox22"
        Me.NdTextBox22.ndDigitazioneConsentita = False
        Me.NdTextBox22.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.NdTextBox22.ndLblText = "Ragione sociale"
        Me.NdTextBox22.Size = New System.Drawing.Size(545, 20)
        Me.NdTextBox22.TabIndex = 13
        Me.NdTextBox22.TabStop = False
        '
        'TabPage6
        '
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(557, 216)
        Me.TabPage6.TabIndex = 2
        Me.TabPage6.Text = "Dati Intermediario"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'protocollo
        '
        Me.protocollo.BackColor = System.Drawing.Color.Transparent
        Me.protocollo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.protocollo.Location = New System.Drawing.Point(12, 12)
        Me.protocollo.Name = "protocollo"
        Me.protocollo.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.protocollo.ndLblText = "Numero"
        Me.protocollo.ndLblWidth = 140
        Me.protocollo.Size = New System.Drawing.Size(337, 20)
        Me.protocollo.TabIndex = 0
        '
        'data
        '
        Me.data.BackColor = System.Drawing.Color.Transparent
        Me.data.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.data.Location = New System.Drawing.Point(12, 38)
        Me.data.Name = "data"
        Me.data.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.data.ndLblText = "Data"
        Me.data.ndLblWidth = 140
        Me.data.Size = New System.Drawing.Size(337, 20)
        Me.data.TabIndex = 1
        '
        'luogoCompilazione
        '
        Me.luogoCompilazione.BackColor = System.Drawing.Color.Transparent
        Me.luogoCompilazione.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.luogoCompilazione.Location = New System.Drawing.Point(12, 90)
        Me.luogoCompilazione.Name = "luogoCompilazione"
        Me.luogoCompilazione.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.luogoCompilazione.ndLblText = "Luogo di compilazione"
        Me.luogoCompilazione.ndLblWidth = 140
        Me.luogoCompilazione.Size = New System.Drawing.Size(337, 20)
        Me.luogoCompilazione.TabIndex = 3
        '
        'dataCompilazione
        '
        Me.dataCompilazione.BackColor = System.Drawing.Color.Transparent
        Me.dataCompilazione.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dataCompilazione.Location = New System.Drawing.Point(12, 116)
        Me.dataCompilazione.Name = "dataCompilazione"
        Me.dataCompilazione.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.dataCompilazione.ndLblText = "Data di compilazione"
        Me.dataCompilazione.ndLblWidth = 140
        Me.dataCompilazione.Size = New System.Drawing.Size(337, 20)
        Me.dataCompilazione.TabIndex = 4
        '
        'mezzoTarga
        '
        Me.mezzoTarga.BackColor = System.Drawing.Color.Transparent
        Me.mezzoTarga.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mezzoTarga.Location = New System.Drawing.Point(12, 142)
        Me.mezzoTarga.Name = "mezzoTarga"
        Me.mezzoTarga.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.mezzoTarga.ndLblText = "Mezzo / targa"
        Me.mezzoTarga.ndLblWidth = 140
        Me.mezzoTarga.Size = New System.Drawing.Size(337, 20)
        Me.mezzoTarga.TabIndex = 5
        '
        'ls_trasportoACuraDi
        '
        Me.ls_trasportoACuraDi.BackColor = System.Drawing.Color.Transparent
        Me.ls_trasportoACuraDi.Location = New System.Drawing.Point(12, 168)
        Me.ls_trasportoACuraDi.Name = "ls_trasportoACuraDi"
        Me.ls_trasportoACuraDi.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.ls_trasportoACuraDi.ndLblText = "Trasporto a cura di"
        Me.ls_trasportoACuraDi.ndLblWidth = 140
        Me.ls_trasportoACuraDi.Size = New System.Drawing.Size(337, 21)
        Me.ls_trasportoACuraDi.TabIndex = 6
        '
        'ls_causaleTrasporto
        '
        Me.ls_causaleTrasporto.BackColor = System.Drawing.Color.Transparent
        Me.ls_causaleTrasporto.Location = New System.Drawing.Point(12, 195)
        Me.ls_causaleTrasporto.Name = "ls_causaleTrasporto"
        Me.ls_causaleTrasporto.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.ls_causaleTrasporto.ndLblText = "Causale trasporto"
        Me.ls_causaleTrasporto.ndLblWidth = 140
        Me.ls_causaleTrasporto.Size = New System.Drawing.Size(337, 21)
        Me.ls_causaleTrasporto.TabIndex = 7
        '
        'note
        '
        Me.note.BackColor = System.Drawing.Color.Transparent
        Me.note.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.note.Location = New System.Drawing.Point(12, 250)
        Me.note.Name = "note"
        Me.note.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.note.ndLblText = "Note"
        Me.note.ndLblWidth = 140
        Me.note.Size = New System.Drawing.Size(860, 20)
        Me.note.TabIndex = 9
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.ddt_articoli)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 276)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(864, 282)
        Me.GroupBox4.TabIndex = 11
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Descrizione dei beni"
        '
        'ddt_articoli
        '
        Me.ddt_articoli.ColumnHeadersHeight = 17
        Me.ddt_articoli.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ddt_articoli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ddt_articoli.Location = New System.Drawing.Point(3, 16)
        Me.ddt_articoli.Name = "ddt_articoli"
        Me.ddt_articoli.ndNomeTabella = Nothing
        Me.ddt_articoli.Size = New System.Drawing.Size(858, 263)
        Me.ddt_articoli.TabIndex = 0
        '
        'frmMDdt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 622)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.note)
        Me.Controls.Add(Me.ls_causaleTrasporto)
        Me.Controls.Add(Me.ls_trasportoACuraDi)
        Me.Controls.Add(Me.mezzoTarga)
        Me.Controls.Add(Me.dataCompilazione)
        Me.Controls.Add(Me.luogoCompilazione)
        Me.Controls.Add(Me.tabIndirizzi)
        Me.Controls.Add(Me.data)
        Me.Controls.Add(Me.protocollo)
        Me.Controls.Add(Me.id_Aziende__Tra)
        Me.Controls.Add(Me.id_Aziende__Des)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMDdt"
        Me.Text = "DDT"
        Me.Controls.SetChildIndex(Me.id_Aziende__Des, 0)
        Me.Controls.SetChildIndex(Me.id_Aziende__Tra, 0)
        Me.Controls.SetChildIndex(Me.protocollo, 0)
        Me.Controls.SetChildIndex(Me.data, 0)
        Me.Controls.SetChildIndex(Me.tabIndirizzi, 0)
        Me.Controls.SetChildIndex(Me.luogoCompilazione, 0)
        Me.Controls.SetChildIndex(Me.dataCompilazione, 0)
        Me.Controls.SetChildIndex(Me.mezzoTarga, 0)
        Me.Controls.SetChildIndex(Me.ls_trasportoACuraDi, 0)
        Me.Controls.SetChildIndex(Me.ls_causaleTrasporto, 0)
        Me.Controls.SetChildIndex(Me.note, 0)
        Me.Controls.SetChildIndex(Me.GroupBox4, 0)
        Me.tabIndirizzi.ResumeLayout(False)
        Me.destinatario.ResumeLayout(False)
        Me.grpDestinazione.ResumeLayout(False)
        Me.trasportatore.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        CType(Me.ddt_articoli, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents id_Aziende__Des As nsControls.ndTextBox
    Friend WithEvents tabIndirizzi As System.Windows.Forms.TabControl
    Friend WithEvents destinatario As System.Windows.Forms.TabPage
    Friend WithEvents trasportatore As System.Windows.Forms.TabPage
    Friend WithEvents desRagioneSociale As nsControls.ndTextBox
    Friend WithEvents grpDestinazione As System.Windows.Forms.GroupBox
    Friend WithEvents desIndirizzo As nsControls.ndTextBox
    Friend WithEvents desNCivico As nsControls.ndTextBox
    Friend WithEvents desProvincia As nsControls.ndTextBox
    Friend WithEvents desComune As nsControls.ndTextBox
    Friend WithEvents desCAP As nsControls.ndTextBox
    Friend WithEvents desCodiceFiscale As nsControls.ndTextBox
    Friend WithEvents id_Aziende__Tra As nsControls.ndTextBox
    Friend WithEvents traCodiceFiscale As nsControls.ndTextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents traNCivico As nsControls.ndTextBox
    Friend WithEvents traProvincia As nsControls.ndTextBox
    Friend WithEvents traComune As nsControls.ndTextBox
    Friend WithEvents traCAP As nsControls.ndTextBox
    Friend WithEvents traIndirizzo As nsControls.ndTextBox
    Friend WithEvents traRagioneSociale As nsControls.ndTextBox
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents NdTextBox1 As nsControls.ndTextBox
    Friend WithEvents NdTextBox2 As nsControls.ndTextBox
    Friend WithEvents NdTextBox3 As nsControls.ndTextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents NdTextBox4 As nsControls.ndTextBox
    Friend WithEvents NdTextBox5 As nsControls.ndTextBox
    Friend WithEvents NdTextBox6 As nsControls.ndTextBox
    Friend WithEvents NdTextBox7 As nsControls.ndTextBox
    Friend WithEvents NdTextBox8 As nsControls.ndTextBox
    Friend WithEvents NdTextBox9 As nsControls.ndTextBox
    Friend WithEvents NdTextBox10 As nsControls.ndTextBox
    Friend WithEvents NdTextBox11 As nsControls.ndTextBox
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents NdTextBox12 As nsControls.ndTextBox
    Friend WithEvents NdTextBox13 As nsControls.ndTextBox
    Friend WithEvents NdTextBox14 As nsControls.ndTextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents NdTextBox15 As nsControls.ndTextBox
    Friend WithEvents NdTextBox16 As nsControls.ndTextBox
    Friend WithEvents NdTextBox17 As nsControls.ndTextBox
    Friend WithEvents NdTextBox18 As nsControls.ndTextBox
    Friend WithEvents NdTextBox19 As nsControls.ndTextBox
    Friend WithEvents NdTextBox20 As nsControls.ndTextBox
    Friend WithEvents NdTextBox21 As nsControls.ndTextBox
    Friend WithEvents NdTextBox22 As nsControls.ndTextBox
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents protocollo As nsControls.ndTextBox
    Friend WithEvents data As nsControls.ndTextBox
    Friend WithEvents desPartitaIva As nsControls.ndTextBox
    Friend WithEvents traPartitaIva As nsControls.ndTextBox
    Friend WithEvents luogoCompilazione As nsControls.ndTextBox
    Friend WithEvents dataCompilazione As nsControls.ndTextBox
    Friend WithEvents mezzoTarga As nsControls.ndTextBox
    Friend WithEvents ls_trasportoACuraDi As nsControls.ndComboBox
    Friend WithEvents ls_causaleTrasporto As nsControls.ndComboBox
    Friend WithEvents note As nsControls.ndTextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents ddt_articoli As nsControls.ndGrigliaMolti
End Class
