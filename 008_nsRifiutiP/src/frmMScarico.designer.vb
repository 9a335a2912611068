<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMScarico
    Inherits frmModelloMod

    Private totSenzaQuestoRecord As Decimal

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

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
    Friend WithEvents desIstatProvincia As nsControls.ndTextBox
    Friend WithEvents desIstatComune As nsControls.ndTextBox
    Friend WithEvents desCodiceFiscale As nsControls.ndTextBox
    Friend WithEvents desAutAlbo As nsControls.ndTextBox
    Friend WithEvents desAutAlboData As nsControls.ndTextBox
    Friend WithEvents id_Aziende__Tra As nsControls.ndTextBox
    Friend WithEvents id_Aziende__Int As nsControls.ndTextBox
    Friend WithEvents traAutAlboData As nsControls.ndTextBox
    Friend WithEvents traAutAlbo As nsControls.ndTextBox
    Friend WithEvents traCodiceFiscale As nsControls.ndTextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents traIstatProvincia As nsControls.ndTextBox
    Friend WithEvents traIstatComune As nsControls.ndTextBox
    Friend WithEvents traNCivico As nsControls.ndTextBox
    Friend WithEvents traProvincia As nsControls.ndTextBox
    Friend WithEvents traComune As nsControls.ndTextBox
    Friend WithEvents traCAP As nsControls.ndTextBox
    Friend WithEvents traIndirizzo As nsControls.ndTextBox
    Friend WithEvents traRagioneSociale As nsControls.ndTextBox
    Friend WithEvents intermediario As System.Windows.Forms.TabPage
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
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents intIstatProvincia As nsControls.ndTextBox
    Friend WithEvents intIstatComune As nsControls.ndTextBox
    Friend WithEvents intNCivico As nsControls.ndTextBox
    Friend WithEvents intProvincia As nsControls.ndTextBox
    Friend WithEvents intComune As nsControls.ndTextBox
    Friend WithEvents intCAP As nsControls.ndTextBox
    Friend WithEvents intIndirizzo As nsControls.ndTextBox
    Friend WithEvents intAutAlboData As nsControls.ndTextBox
    Friend WithEvents intAutAlbo As nsControls.ndTextBox
    Friend WithEvents intCodiceFiscale As nsControls.ndTextBox
    Friend WithEvents intRagioneSociale As nsControls.ndTextBox
    Friend WithEvents nFormulario As nsControls.ndTextBox
    Friend WithEvents dataFormulario As nsControls.ndTextBox
    Friend WithEvents nRegistrazione As nsControls.ndTextBox
    Friend WithEvents dataRegistrazione As nsControls.ndTextBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents descrizioneCER As nsControls.ndTextBox
    Friend WithEvents CER As nsControls.ndTextBox
    Friend WithEvents statoFisico As nsControls.ndComboBox
    Friend WithEvents carChimicoFisiche As nsControls.ndTextBox
    Friend WithEvents nColli As nsControls.ndTextBox
    Friend WithEvents classePericolosita As nsControls.ndComboBox
    Friend WithEvents quantitaMc As nsControls.ndTextBox
    Friend WithEvents quantitaLitri As nsControls.ndTextBox
    Friend WithEvents quantitaKg As nsControls.ndTextBox
    Friend WithEvents percorso As nsControls.ndTextBox
    Friend WithEvents quantitaKgVerificato As nsControls.ndTextBox
    Friend WithEvents pesoDaVerificare As nsControls.ndCheckBox
    Friend WithEvents traTarga As nsControls.ndTextBox
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents traDataInizioTrasporto As nsControls.ndTextBox
    Friend WithEvents traCognomeNome As nsControls.ndTextBox
    Friend WithEvents traTargaRimorchio As nsControls.ndTextBox
    Friend WithEvents normativaADR As nsControls.ndCheckBox
    Friend WithEvents annotazioni As nsControls.ndTextBox
    Friend WithEvents codAttivitaDest As nsControls.ndComboBox
    Friend WithEvents traStabilimento As nsControls.ndTextBox
    Friend WithEvents traContoProprio As nsControls.ndCheckBox
    Friend WithEvents lblGiacenza As Label
    Friend WithEvents Label1 As Label
End Class
