<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMCarico
    Inherits nsRifiutiP.frmModelloMod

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
        Me.dataRegistrazione = New nsControls.ndTextBox
        Me.cer = New nsControls.ndTextBox
        Me.descrizioneCer = New nsControls.ndTextBox
        Me.quantitaKg = New nsControls.ndTextBox
        Me.quantitaLitri = New nsControls.ndTextBox
        Me.quantitaMc = New nsControls.ndTextBox
        Me.statoFisico = New nsControls.ndComboBox
        Me.annotazioni = New nsControls.ndTextBox
        Me.nRegistrazione = New nsControls.ndTextBox
        Me.classePericolosita = New nsControls.ndComboBox
        Me.SuspendLayout()
        '
        'dataRegistrazione
        '
        Me.dataRegistrazione.BackColor = System.Drawing.Color.Transparent
        Me.dataRegistrazione.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dataRegistrazione.Location = New System.Drawing.Point(383, 12)
        Me.dataRegistrazione.Name = "dataRegistrazione"
        Me.dataRegistrazione.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.dataRegistrazione.ndLblText = "Data registrazione"
        Me.dataRegistrazione.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.dataRegistrazione.Size = New System.Drawing.Size(294, 20)
        Me.dataRegistrazione.TabIndex = 1
        '
        'cer
        '
        Me.cer.BackColor = System.Drawing.Color.Transparent
        Me.cer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cer.Location = New System.Drawing.Point(12, 38)
        Me.cer.Name = "cer"
        Me.cer.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.cer.ndLblText = "CER"
        Me.cer.ndSfoglia = True
        Me.cer.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.cer.Size = New System.Drawing.Size(365, 20)
        Me.cer.TabIndex = 2
        '
        'descrizioneCer
        '
        Me.descrizioneCer.BackColor = System.Drawing.Color.Transparent
        Me.descrizioneCer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.descrizioneCer.Location = New System.Drawing.Point(383, 38)
        Me.descrizioneCer.Name = "descrizioneCer"
        Me.descrizioneCer.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.descrizioneCer.ndLblText = "Descrizione CER"
        Me.descrizioneCer.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.descrizioneCer.Size = New System.Drawing.Size(489, 20)
        Me.descrizioneCer.TabIndex = 3
        '
        'quantitaKg
        '
        Me.quantitaKg.BackColor = System.Drawing.Color.Transparent
        Me.quantitaKg.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quantitaKg.Location = New System.Drawing.Point(12, 64)
        Me.quantitaKg.Name = "quantitaKg"
        Me.quantitaKg.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.quantitaKg.ndLblText = "Quantità in Kg"
        Me.quantitaKg.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.quantitaKg.Size = New System.Drawing.Size(365, 20)
        Me.quantitaKg.TabIndex = 4
        '
        'quantitaLitri
        '
        Me.quantitaLitri.BackColor = System.Drawing.Color.Transparent
        Me.quantitaLitri.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quantitaLitri.Location = New System.Drawing.Point(383, 64)
        Me.quantitaLitri.Name = "quantitaLitri"
        Me.quantitaLitri.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.quantitaLitri.ndLblText = "Quantità in litri"
        Me.quantitaLitri.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.quantitaLitri.Size = New System.Drawing.Size(294, 20)
        Me.quantitaLitri.TabIndex = 5
        '
        'quantitaMc
        '
        Me.quantitaMc.BackColor = System.Drawing.Color.Transparent
        Me.quantitaMc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quantitaMc.Location = New System.Drawing.Point(12, 90)
        Me.quantitaMc.Name = "quantitaMc"
        Me.quantitaMc.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.quantitaMc.ndLblText = "Quantità in metri cubi"
        Me.quantitaMc.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.quantitaMc.Size = New System.Drawing.Size(365, 20)
        Me.quantitaMc.TabIndex = 6
        '
        'statoFisico
        '
        Me.statoFisico.BackColor = System.Drawing.Color.Transparent
        Me.statoFisico.Location = New System.Drawing.Point(12, 116)
        Me.statoFisico.Name = "statoFisico"
        Me.statoFisico.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.statoFisico.ndLblText = "Stato fisico"
        Me.statoFisico.Size = New System.Drawing.Size(365, 22)
        Me.statoFisico.TabIndex = 7
        '
        'annotazioni
        '
        Me.annotazioni.BackColor = System.Drawing.Color.Transparent
        Me.annotazioni.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.annotazioni.Location = New System.Drawing.Point(12, 144)
        Me.annotazioni.Name = "annotazioni"
        Me.annotazioni.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.annotazioni.ndLblText = "Annotazioni"
        Me.annotazioni.ndMultiLine = True
        Me.annotazioni.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.annotazioni.Size = New System.Drawing.Size(860, 120)
        Me.annotazioni.TabIndex = 9
        '
        'nRegistrazione
        '
        Me.nRegistrazione.BackColor = System.Drawing.Color.Transparent
        Me.nRegistrazione.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nRegistrazione.Location = New System.Drawing.Point(12, 12)
        Me.nRegistrazione.Name = "nRegistrazione"
        Me.nRegistrazione.ndDigitazioneConsentita = False
        Me.nRegistrazione.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.nRegistrazione.ndLblText = "Num. registrazione"
        Me.nRegistrazione.ndTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.nRegistrazione.Size = New System.Drawing.Size(365, 20)
        Me.nRegistrazione.TabIndex = 0
        Me.nRegistrazione.TabStop = False
        '
        'classePericolosita
        '
        Me.classePericolosita.BackColor = System.Drawing.Color.Transparent
        Me.classePericolosita.Location = New System.Drawing.Point(383, 116)
        Me.classePericolosita.Name = "classePericolosita"
        Me.classePericolosita.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.classePericolosita.ndLblText = "Classe pericolosità"
        Me.classePericolosita.Size = New System.Drawing.Size(489, 22)
        Me.classePericolosita.TabIndex = 8
        '
        'frmMCarico
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 335)
        Me.Controls.Add(Me.classePericolosita)
        Me.Controls.Add(Me.nRegistrazione)
        Me.Controls.Add(Me.annotazioni)
        Me.Controls.Add(Me.statoFisico)
        Me.Controls.Add(Me.quantitaMc)
        Me.Controls.Add(Me.quantitaLitri)
        Me.Controls.Add(Me.quantitaKg)
        Me.Controls.Add(Me.descrizioneCer)
        Me.Controls.Add(Me.cer)
        Me.Controls.Add(Me.dataRegistrazione)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMCarico"
        Me.Text = "Operazione di CARICO"
        Me.Controls.SetChildIndex(Me.dataRegistrazione, 0)
        Me.Controls.SetChildIndex(Me.cer, 0)
        Me.Controls.SetChildIndex(Me.descrizioneCer, 0)
        Me.Controls.SetChildIndex(Me.quantitaKg, 0)
        Me.Controls.SetChildIndex(Me.quantitaLitri, 0)
        Me.Controls.SetChildIndex(Me.quantitaMc, 0)
        Me.Controls.SetChildIndex(Me.statoFisico, 0)
        Me.Controls.SetChildIndex(Me.annotazioni, 0)
        Me.Controls.SetChildIndex(Me.nRegistrazione, 0)
        Me.Controls.SetChildIndex(Me.classePericolosita, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dataRegistrazione As nsControls.ndTextBox
    Friend WithEvents cer As nsControls.ndTextBox
    Friend WithEvents descrizioneCer As nsControls.ndTextBox
    Friend WithEvents quantitaKg As nsControls.ndTextBox
    Friend WithEvents quantitaLitri As nsControls.ndTextBox
    Friend WithEvents quantitaMc As nsControls.ndTextBox
    Friend WithEvents statoFisico As nsControls.ndComboBox
    Friend WithEvents annotazioni As nsControls.ndTextBox
    Friend WithEvents nRegistrazione As nsControls.ndTextBox
    Friend WithEvents classePericolosita As nsControls.ndComboBox
End Class
