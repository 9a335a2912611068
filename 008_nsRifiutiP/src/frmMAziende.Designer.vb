<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMAziende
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.partitaIva = New nsControls.ndTextBox()
        Me.descrizione = New nsControls.ndTextBox()
        Me.ragioneSociale = New nsControls.ndTextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.autAlboData = New nsControls.ndTextBox()
        Me.autAlbo = New nsControls.ndTextBox()
        Me.trasportatore = New nsControls.ndCheckBox()
        Me.destinatario = New nsControls.ndCheckBox()
        Me.intermediario = New nsControls.ndCheckBox()
        Me.codiceFiscale = New nsControls.ndTextBox()
        Me.aziende_sedi = New nsRifiutiP.ndGrigliaMoltiExpand()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1.SuspendLayout()
        CType(Me.aziende_sedi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'partitaIva
        '
        Me.partitaIva.BackColor = System.Drawing.Color.Transparent
        Me.partitaIva.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.partitaIva.Location = New System.Drawing.Point(6, 45)
        Me.partitaIva.Name = "partitaIva"
        Me.partitaIva.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.partitaIva.ndLblText = "Partita IVA"
        Me.partitaIva.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.partitaIva.Size = New System.Drawing.Size(547, 20)
        Me.partitaIva.TabIndex = 1
        '
        'descrizione
        '
        Me.descrizione.BackColor = System.Drawing.Color.Transparent
        Me.descrizione.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.descrizione.Location = New System.Drawing.Point(6, 149)
        Me.descrizione.Name = "descrizione"
        Me.descrizione.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.descrizione.ndLblText = "Descrizione attività"
        Me.descrizione.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.descrizione.Size = New System.Drawing.Size(547, 20)
        Me.descrizione.TabIndex = 8
        '
        'ragioneSociale
        '
        Me.ragioneSociale.BackColor = System.Drawing.Color.Transparent
        Me.ragioneSociale.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ragioneSociale.Location = New System.Drawing.Point(6, 19)
        Me.ragioneSociale.Name = "ragioneSociale"
        Me.ragioneSociale.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.ragioneSociale.ndLblText = "Ragione sociale"
        Me.ragioneSociale.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.ragioneSociale.Size = New System.Drawing.Size(547, 20)
        Me.ragioneSociale.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.autAlboData)
        Me.GroupBox1.Controls.Add(Me.autAlbo)
        Me.GroupBox1.Controls.Add(Me.trasportatore)
        Me.GroupBox1.Controls.Add(Me.destinatario)
        Me.GroupBox1.Controls.Add(Me.intermediario)
        Me.GroupBox1.Controls.Add(Me.codiceFiscale)
        Me.GroupBox1.Controls.Add(Me.ragioneSociale)
        Me.GroupBox1.Controls.Add(Me.descrizione)
        Me.GroupBox1.Controls.Add(Me.partitaIva)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(566, 180)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "DATI GENERICI"
        '
        'autAlboData
        '
        Me.autAlboData.BackColor = System.Drawing.Color.Transparent
        Me.autAlboData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.autAlboData.Location = New System.Drawing.Point(382, 97)
        Me.autAlboData.Name = "autAlboData"
        Me.autAlboData.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.autAlboData.ndLblText = "del"
        Me.autAlboData.ndLblWidth = 30
        Me.autAlboData.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.autAlboData.Size = New System.Drawing.Size(171, 20)
        Me.autAlboData.TabIndex = 4
        '
        'autAlbo
        '
        Me.autAlbo.BackColor = System.Drawing.Color.Transparent
        Me.autAlbo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.autAlbo.Location = New System.Drawing.Point(6, 97)
        Me.autAlbo.Name = "autAlbo"
        Me.autAlbo.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.autAlbo.ndLblText = "N. Autorizzazione / Albo"
        Me.autAlbo.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.autAlbo.Size = New System.Drawing.Size(370, 20)
        Me.autAlbo.TabIndex = 3
        '
        'trasportatore
        '
        Me.trasportatore.BackColor = System.Drawing.Color.Transparent
        Me.trasportatore.Location = New System.Drawing.Point(152, 123)
        Me.trasportatore.Name = "trasportatore"
        Me.trasportatore.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.trasportatore.ndLblText = "Trasportatore"
        Me.trasportatore.ndLblWidth = 85
        Me.trasportatore.Size = New System.Drawing.Size(120, 20)
        Me.trasportatore.TabIndex = 5
        Me.trasportatore.value = System.Windows.Forms.CheckState.Unchecked
        '
        'destinatario
        '
        Me.destinatario.BackColor = System.Drawing.Color.Transparent
        Me.destinatario.Location = New System.Drawing.Point(433, 123)
        Me.destinatario.Name = "destinatario"
        Me.destinatario.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.destinatario.ndLblText = "Destinatario"
        Me.destinatario.ndLblWidth = 85
        Me.destinatario.Size = New System.Drawing.Size(120, 20)
        Me.destinatario.TabIndex = 7
        Me.destinatario.value = System.Windows.Forms.CheckState.Unchecked
        '
        'intermediario
        '
        Me.intermediario.BackColor = System.Drawing.Color.Transparent
        Me.intermediario.Location = New System.Drawing.Point(292, 123)
        Me.intermediario.Name = "intermediario"
        Me.intermediario.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.intermediario.ndLblText = "Intermediario"
        Me.intermediario.ndLblWidth = 85
        Me.intermediario.Size = New System.Drawing.Size(121, 20)
        Me.intermediario.TabIndex = 6
        Me.intermediario.value = System.Windows.Forms.CheckState.Unchecked
        '
        'codiceFiscale
        '
        Me.codiceFiscale.BackColor = System.Drawing.Color.Transparent
        Me.codiceFiscale.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.codiceFiscale.Location = New System.Drawing.Point(6, 71)
        Me.codiceFiscale.Name = "codiceFiscale"
        Me.codiceFiscale.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.codiceFiscale.ndLblText = "Codice fiscale"
        Me.codiceFiscale.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.codiceFiscale.Size = New System.Drawing.Size(547, 20)
        Me.codiceFiscale.TabIndex = 2
        '
        'aziende_sedi
        '
        Me.aziende_sedi.ColumnHeadersHeight = 17
        Me.aziende_sedi.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.aziende_sedi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.aziende_sedi.Location = New System.Drawing.Point(3, 16)
        Me.aziende_sedi.Name = "aziende_sedi"
        Me.aziende_sedi.ndNomeTabella = Nothing
        Me.aziende_sedi.Size = New System.Drawing.Size(902, 185)
        Me.aziende_sedi.TabIndex = 2
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.aziende_sedi)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 198)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(908, 204)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "SEDI"
        '
        'frmMAziende
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(932, 473)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMAziende"
        Me.Text = "Azienda"
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.GroupBox2, 0)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.aziende_sedi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ragioneSociale As nsControls.ndTextBox
    Friend WithEvents descrizione As nsControls.ndTextBox
    Friend WithEvents partitaIva As nsControls.ndTextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents codiceFiscale As nsControls.ndTextBox
    Friend WithEvents trasportatore As nsControls.ndCheckBox
    Friend WithEvents destinatario As nsControls.ndCheckBox
    Friend WithEvents intermediario As nsControls.ndCheckBox
    Friend WithEvents autAlboData As nsControls.ndTextBox
    Friend WithEvents autAlbo As nsControls.ndTextBox
    Friend WithEvents aziende_sedi As nsRifiutiP.ndGrigliaMoltiExpand
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
