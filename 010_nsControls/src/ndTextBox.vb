Imports System.ComponentModel

''' <summary>
''' Campo di testo: etichetta, casella e (ndSfoglia) un pulsante di ricerca che alza evIcoSfogliaClick.
''' Il testo digitato è convertito nel tipo della colonna (numeri con la virgola, date gg/mm/aaaa).
''' Con setList il campo salva l'id di una lista e mostra la colonna colDisplay.
''' </summary>
Public Class ndTextBox
    Inherits ndControlloSingolo

    Private WithEvents txt As New TextBox
    Private WithEvents btnSfoglia As New Button
    Private _digitazioneConsentita As Boolean = True
    Private _multiLine As Boolean

    ''' <summary>Click sul pulsante di ricerca.</summary>
    Public Event evIcoSfogliaClick(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        MyBase.New()
        btnSfoglia.Text = "..."
        btnSfoglia.Visible = False
        btnSfoglia.TabStop = False
        Controls.Add(txt)
        Controls.Add(btnSfoglia)
        fnLayout()
    End Sub

    Protected Overrides ReadOnly Property editor As Control
        Get
            Return txt
        End Get
    End Property

    Protected Overrides Sub fnLayout()
        If txt Is Nothing Then Exit Sub
        Dim wBtn As Integer = If(btnSfoglia.Visible, 24, 0)
        lbl.SetBounds(0, 0, Math.Min(ndLblWidth, Width), If(_multiLine, txt.PreferredHeight, Height))
        txt.SetBounds(ndLblWidth, 0, Math.Max(0, Width - ndLblWidth - wBtn), Height)
        btnSfoglia.SetBounds(Width - wBtn, 0, wBtn, Math.Min(Height, txt.PreferredHeight))
    End Sub

#Region "proprietà di designer"
    <DefaultValue(GetType(HorizontalAlignment), "Left")>
    Public Property ndTextAlign As HorizontalAlignment
        Get
            Return txt.TextAlign
        End Get
        Set(ByVal value As HorizontalAlignment)
            txt.TextAlign = value
        End Set
    End Property

    ''' <summary>Mostra il pulsante di ricerca.</summary>
    <DefaultValue(False)>
    Public Property ndSfoglia As Boolean
        Get
            Return btnSfoglia.Visible
        End Get
        Set(ByVal value As Boolean)
            btnSfoglia.Visible = value
            fnLayout()
        End Set
    End Property

    ''' <summary>False: il valore si cambia solo da codice o dal pulsante di ricerca.</summary>
    <DefaultValue(True)>
    Public Property ndDigitazioneConsentita As Boolean
        Get
            Return _digitazioneConsentita
        End Get
        Set(ByVal value As Boolean)
            _digitazioneConsentita = value
            fnImpostaEditabile(editabile)
        End Set
    End Property

    ''' <summary>Testo mascherato (password).</summary>
    <DefaultValue(False)>
    Public Property ndNegaLettura As Boolean
        Get
            Return txt.UseSystemPasswordChar
        End Get
        Set(ByVal value As Boolean)
            txt.UseSystemPasswordChar = value
        End Set
    End Property

    <DefaultValue(False)>
    Public Property ndMultiLine As Boolean
        Get
            Return _multiLine
        End Get
        Set(ByVal value As Boolean)
            _multiLine = value
            txt.Multiline = value
            txt.AcceptsReturn = value
            txt.ScrollBars = If(value, ScrollBars.Vertical, ScrollBars.None)
            lbl.TextAlign = If(value, ContentAlignment.TopLeft, ContentAlignment.MiddleLeft)
            fnLayout()
        End Set
    End Property
#End Region

    ''' <summary>Testo della casella; scriverlo equivale a digitarlo (passa per la conversione nel record).</summary>
    <Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Overrides Property Text As String
        Get
            Return txt.Text
        End Get
        Set(ByVal value As String)
            txt.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Lista di valori: si salva la colonna colValue (Nothing: "id", o colDisplay per una lista che salva il valore mostrato) della riga scelta, si mostra colDisplay.
    ''' filtro limita le righe; gli altri argomenti non sono usati.
    ''' </summary>
    Public Sub setList(ByVal lista As clsSourceControlList, ByVal blnValoreId As Boolean, ByVal colDisplay As String, ByVal filtro As ns.iFilter, ByVal colValue As Object, ByVal blnAltro As Boolean)
        fnSetList(lista, colDisplay, filtro, colValue, Nothing)
        fnMostra()
    End Sub

    Protected Overrides Sub fnMostra()
        inMostra = True
        Try
            txt.Text = fnTesto(_value)
        Finally
            inMostra = False
        End Try
    End Sub

    Protected Overrides Sub fnImpostaEditabile(ByVal editabile As Boolean)
        txt.ReadOnly = Not (editabile AndAlso _digitazioneConsentita)
        btnSfoglia.Enabled = editabile
    End Sub

    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txt.TextChanged
        If inMostra Then Exit Sub
        fnNuovoValore(fnValoreDaTesto(txt.Text))
        OnTextChanged(e)
    End Sub

    ''' <summary>All'uscita il testo è riscritto nel formato standard (es. 1/2/24 diventa 01/02/2024).</summary>
    Private Sub txt_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles txt.Leave
        If Not erroreFormato Then fnMostra()
    End Sub

    Private Sub btnSfoglia_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSfoglia.Click
        RaiseEvent evIcoSfogliaClick(Me, e)
    End Sub

End Class
