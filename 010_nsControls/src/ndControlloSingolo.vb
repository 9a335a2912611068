Imports System.ComponentModel
Imports ns.nsDB

''' <summary>
''' Base dei controlli di un campo (ndTextBox, ndCheckBox, ndComboBox): un'etichetta e un editor, legati
''' alla colonna ndNomeCampo (il Name del controllo) di un record di clsDati. Con
''' ndAggAutomatico ogni modifica è scritta subito nel record e segnalata con evDataValueChanged.
''' </summary>
Public MustInherit Class ndControlloSingolo
    Inherits UserControl
    Implements iCtlAssociatoSingoloCampo

    ''' <summary>Valore da mostrare: il gestore può sostituire e.value (es. "*" per una password).</summary>
    Public Class beforeFormatEventArgs
        Inherits EventArgs
        Public value As Object
        Public Sub New(ByVal value As Object)
            Me.value = value
        End Sub
    End Class

    ''' <summary>Testo digitato da convertire: il gestore può sostituire e.value con il valore da salvare.</summary>
    Public Class beforeUnFormatEventArgs
        Inherits EventArgs
        Public value As Object
        Public Sub New(ByVal value As Object)
            Me.value = value
        End Sub
    End Class

    ''' <summary>Stato del controllo: i blocchi attivi con il loro motivo.</summary>
    Public Class clsStato
        Public lstBlocchi As New Dictionary(Of enTipoBlocco, String)
    End Class

    Public Event evBeforeFormat(ByVal sender As Object, ByVal e As beforeFormatEventArgs)
    Public Event evBeforeUnFormat(ByVal sender As Object, ByVal e As beforeUnFormatEventArgs)
    Public Event evDataValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event evEnter(ByVal sender As Object, ByVal e As EventArgs)

    Protected lbl As New Label
    Private tt As ToolTip
    Private _lblWidth As Integer = 100
    Private _stato As New clsStato
    Private _visualizzaMessaggio As delVisualizzaMessaggio

    Private _dr As DataRow
    Protected _value As Object = DBNull.Value
    Private _valoreIniziale As Object = DBNull.Value
    Private _errFormato As clsErrore
    Private _errEsterno As clsErrore
    Private _obbligatorio As Boolean
    Private _aggAutomatico As Boolean

    ''' <summary>True mentre il controllo scrive nell'editor (i cambi dell'editor non sono dell'utente).</summary>
    Protected inMostra As Boolean

    ' lista di valori (setList): si salva colValue, si mostra colDisplay
    Protected lista As clsSourceControlList
    Protected colDisplay As String
    Protected colValue As String = "id"
    Protected filtroLista As ns.iFilter
    Protected orderByLista As String

    Protected Sub New()
        MyBase.New()
        BackColor = Color.Transparent
        lbl.AutoSize = False
        lbl.TextAlign = ContentAlignment.MiddleLeft
        lbl.Font = New Font("Verdana", 8.0!)
        Controls.Add(lbl)
        Size = New Size(200, 20)
    End Sub

    ''' <summary>L'editor del valore (TextBox, CheckBox, ComboBox).</summary>
    Protected MustOverride ReadOnly Property editor As Control
    ''' <summary>Mostra _value nell'editor.</summary>
    Protected MustOverride Sub fnMostra()
    ''' <summary>Rende l'editor modificabile o no.</summary>
    Protected MustOverride Sub fnImpostaEditabile(ByVal editabile As Boolean)

#Region "proprietà di designer"
    Public Property ndLblText As String
        Get
            Return lbl.Text
        End Get
        Set(ByVal value As String)
            lbl.Text = value
        End Set
    End Property

    Public Property ndLblFont As Font
        Get
            Return lbl.Font
        End Get
        Set(ByVal value As Font)
            lbl.Font = value
        End Set
    End Property

    <DefaultValue(100)>
    Public Property ndLblWidth As Integer
        Get
            Return _lblWidth
        End Get
        Set(ByVal value As Integer)
            _lblWidth = value
            fnLayout()
        End Set
    End Property
#End Region

#Region "layout"
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        fnLayout()
    End Sub

    ''' <summary>Etichetta a sinistra larga ndLblWidth, editor nel resto.</summary>
    Protected Overridable Sub fnLayout()
        lbl.SetBounds(0, 0, Math.Min(_lblWidth, Width), Height)
        If editor IsNot Nothing Then editor.SetBounds(_lblWidth, 0, Math.Max(0, Width - _lblWidth), Height)
    End Sub
#End Region

#Region "valore"
    ''' <summary>Nome della colonna: il Name del controllo.</summary>
    <Browsable(False)>
    Public ReadOnly Property ndNomeCampo As String Implements iCtlAssociatoSingoloCampo.ndNomeCampo
        Get
            Return Name
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ndDr As DataRow Implements iCtlAssociatoSingoloCampo.ndDr
        Get
            Return _dr
        End Get
    End Property

    ''' <summary>True se il controllo è legato a una colonna esistente del record.</summary>
    Protected ReadOnly Property associato As Boolean
        Get
            Return _dr IsNot Nothing AndAlso _dr.Table.Columns.Contains(ndNomeCampo)
        End Get
    End Property

    ''' <summary>Tipo della colonna (Nothing se non associato).</summary>
    Protected ReadOnly Property tipoColonna As Type
        Get
            If Not associato Then Return Nothing
            Return _dr.Table.Columns(ndNomeCampo).DataType
        End Get
    End Property

    ''' <summary>Valore attuale (DBNull se vuoto).</summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ndDataValue As Object
        Get
            Return _value
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ndStato As clsStato
        Get
            Return _stato
        End Get
    End Property

    ''' <summary>Imposta il valore da codice (converte nel tipo della colonna) e lo mostra.</summary>
    Public Sub setDataValue(ByVal v As Object)
        fnNuovoValore(v)
        fnMostra()
    End Sub

    ''' <summary>Valore nuovo (dall'utente o da codice): conversione, scrittura nel record, evento.</summary>
    Protected Sub fnNuovoValore(ByVal v As Object)
        Dim ris As Object = Nothing
        _errEsterno = Nothing
        If Not TypeOf v Is clsValoreNonInLista AndAlso fnConverti(v, tipoColonna, ris) Then
            _errFormato = Nothing
            _value = ris
            If _aggAutomatico Then
                If associato AndAlso Not _dr.Table.Columns(ndNomeCampo).ReadOnly Then _dr(ndNomeCampo) = _value
                RaiseEvent evDataValueChanged(Me, EventArgs.Empty)
            End If
        Else
            _errFormato = New clsErrore(enTipoErrore.bloccante, "Valore non valido: " & Convert.ToString(v))
        End If
        fnAggiornaAspetto(enAggiornaAspetto.tutto)
    End Sub

    ''' <summary>True se l'ultimo valore dato non era convertibile.</summary>
    Protected ReadOnly Property erroreFormato As Boolean
        Get
            Return _errFormato IsNot Nothing
        End Get
    End Property

    ''' <summary>Testo da mostrare per il valore v (evBeforeFormat, poi lista o formato italiano).</summary>
    Protected Function fnTesto(ByVal v As Object) As String
        Dim e As New beforeFormatEventArgs(v)
        RaiseEvent evBeforeFormat(Me, e)
        If lista IsNot Nothing AndAlso Not fnIsVuoto(e.value) Then
            Dim r As DataRow = fnRigaLista(e.value)
            If r IsNot Nothing Then Return fnFormat(r(colDisplay))
        End If
        Return fnFormat(e.value)
    End Function

    ''' <summary>Valore per il testo digitato (evBeforeUnFormat, poi ricerca nella lista).</summary>
    Protected Function fnValoreDaTesto(ByVal testo As String) As Object
        Dim e As New beforeUnFormatEventArgs(testo)
        RaiseEvent evBeforeUnFormat(Me, e)
        If lista IsNot Nothing AndAlso TypeOf e.value Is String AndAlso CStr(e.value) <> "" Then
            For Each r As DataRow In fnRigheLista()
                If String.Equals(fnFormat(r(colDisplay)), CStr(e.value).Trim, StringComparison.CurrentCultureIgnoreCase) Then Return r(colValue)
            Next
            Return New clsValoreNonInLista
        End If
        Return e.value
    End Function

    ''' <summary>Segnaposto di un testo che non è nella lista: non è convertibile, quindi dà errore.</summary>
    Private Class clsValoreNonInLista
        Public Overrides Function ToString() As String
            Return "non presente nell'elenco"
        End Function
    End Class
#End Region

#Region "lista di valori"
    Protected Sub fnSetList(ByVal lista As clsSourceControlList, ByVal colDisplay As String, ByVal filtro As ns.iFilter, ByVal colValue As Object, ByVal orderBy As String)
        Me.lista = lista
        Me.colDisplay = colDisplay
        Me.filtroLista = filtro
        Me.colValue = If(TryCast(colValue, String), If(TypeOf lista Is clsSourceControlListMdb_OnlyValue, colDisplay, "id"))
        Me.orderByLista = orderBy
    End Sub

    ''' <summary>Righe della lista con il filtro e l'ordinamento dati.</summary>
    Protected Function fnRigheLista() As DataRow()
        Dim f As String = ""
        If filtroLista IsNot Nothing Then f = filtroLista.ndToDT
        Return lista.ndDt.Select(f, If(orderByLista, ""))
    End Function

    Protected Function fnRigaLista(ByVal v As Object) As DataRow
        For Each r As DataRow In lista.ndDt.Rows
            If fnFormat(r(colValue)) = fnFormat(v) Then Return r
        Next
        Return Nothing
    End Function
#End Region

#Region "iCtlAssociato"
    ''' <summary>Il controllo legge il suo record in fnAssocia.</summary>
    Public Sub fnInitialize(ByVal dati As clsDati, ByVal datiInfo As clsDatiInfo) Implements iCtlAssociato.fnInitialize
    End Sub

    ''' <summary>Lega il controllo al record idRecord (se -1, al record idxRecord) della tabella nomeTabella.</summary>
    Public Sub fnAssocia(ByVal dati As clsDati, ByVal nomeTabella As String, ByVal idxRecord As Integer, ByVal idRecord As Long) Implements iCtlAssociatoSingoloCampo.fnAssocia
        Dim t As clsDati = dati
        If Not String.IsNullOrEmpty(nomeTabella) AndAlso dati.lstTabelleMolti IsNot Nothing AndAlso dati.lstTabelleMolti.ContainsKey(nomeTabella) Then t = dati.lstTabelleMolti(nomeTabella)
        Dim idx As Integer = If(idRecord <> -1, t.getRowIndex(idRecord), idxRecord)
        _dr = If(idx >= 0 AndAlso idx < t.lstRecord.Count, t.lstRecord(idx), Nothing)
        _errFormato = Nothing
        _errEsterno = Nothing
        _value = If(associato, _dr(ndNomeCampo), DBNull.Value)
        fnMostra()
        fnAggiornaAspetto(enAggiornaAspetto.tutto)
    End Sub

    Public WriteOnly Property ndVisualizzaMessaggio As delVisualizzaMessaggio Implements iCtlAssociato.ndVisualizzaMessaggio
        Set(ByVal value As delVisualizzaMessaggio)
            _visualizzaMessaggio = value
        End Set
    End Property

    Public Overridable Sub onAssociaAllControlEnd() Implements iCtlAssociato.onAssociaAllControlEnd
        fnAggiornaAspetto(enAggiornaAspetto.tutto)
    End Sub

    <Browsable(False)>
    Public ReadOnly Property isModified As Boolean Implements iCtlAssociato.isModified
        Get
            Return Not fnUguali(_valoreIniziale, _value)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ndAggAutomatico As Boolean Implements iCtlAssociato.ndAggAutomatico
        Get
            Return _aggAutomatico
        End Get
        Set(ByVal value As Boolean)
            _aggAutomatico = value
        End Set
    End Property

    Public Sub setValoriIniziali() Implements iCtlAssociato.setValoriIniziali
        _valoreIniziale = _value
    End Sub

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ndObbligatorio As Boolean Implements iCtlAssociatoSingoloCampo.ndObbligatorio
        Get
            Return _obbligatorio
        End Get
        Set(ByVal value As Boolean)
            _obbligatorio = value
            fnAggiornaAspetto(enAggiornaAspetto.tutto)
        End Set
    End Property

    ''' <summary>Errore attuale: valore non valido, poi errore impostato (setErr), poi obbligatorio vuoto.</summary>
    Public Function getErr() As clsErrore Implements iCtlAssociato.getErr
        If _errFormato IsNot Nothing Then Return _errFormato
        If _errEsterno IsNot Nothing Then Return _errEsterno
        If _obbligatorio AndAlso fnIsVuoto(_value) AndAlso _stato.lstBlocchi.Count = 0 Then Return New clsErrore(enTipoErrore.bloccante, "Campo obbligatorio")
        Return New clsErrore(enTipoErrore.nessuno, "")
    End Function

    ''' <summary>Toglie l'errore impostato con setErr (es. quello del server); l'errore di formato resta.</summary>
    Public Sub fnClearErr() Implements iCtlAssociato.fnClearErr
        _errEsterno = Nothing
        fnAggiornaAspetto(enAggiornaAspetto.error)
    End Sub

    Public Sub setErr(ByVal err As clsErrore) Implements iCtlAssociatoSingoloCampo.setErr
        _errEsterno = If(err IsNot Nothing AndAlso err.tipo <> enTipoErrore.nessuno, err, Nothing)
        fnAggiornaAspetto(enAggiornaAspetto.error)
    End Sub

    Public Sub fnAggiungiBlocco(ByVal tipo As enTipoBlocco, ByVal motivo As String) Implements iCtlAssociatoSingoloCampo.fnAggiungiBlocco
        _stato.lstBlocchi(tipo) = motivo
        fnAggiornaAspetto(enAggiornaAspetto.tutto)
    End Sub

    ''' <summary>Toglie il blocco tipo; tutti li toglie tutti.</summary>
    Public Sub fnRimuoviBlocco(ByVal tipo As enTipoBlocco) Implements iCtlAssociatoSingoloCampo.fnRimuoviBlocco
        If tipo = enTipoBlocco.tutti Then _stato.lstBlocchi.Clear() Else _stato.lstBlocchi.Remove(tipo)
        fnAggiornaAspetto(enAggiornaAspetto.tutto)
    End Sub

    ''' <summary>True se l'utente può cambiare il valore (associato e senza blocchi).</summary>
    Protected ReadOnly Property editabile As Boolean
        Get
            Return associato AndAlso _stato.lstBlocchi.Count = 0
        End Get
    End Property

    ''' <summary>Sfondo dell'editor senza errori.</summary>
    Protected Overridable Function coloreSfondo(ByVal editabile As Boolean) As Color
        Return If(editabile, SystemColors.Window, SystemColors.Control)
    End Function

    ''' <summary>Colori: etichetta blu se obbligatorio, editor rosso se in errore, grigio se bloccato.</summary>
    Public Sub fnAggiornaAspetto(ByVal tipo As enAggiornaAspetto) Implements iCtlAssociato.fnAggiornaAspetto
        fnImpostaEditabile(editabile)
        lbl.ForeColor = If(_obbligatorio, Color.DarkBlue, SystemColors.ControlText)
        Dim err As clsErrore = getErr()
        If editor Is Nothing Then Exit Sub
        If err.tipo <> enTipoErrore.nessuno Then
            editor.BackColor = Color.MistyRose
            fnToolTip(err.descr)
        Else
            editor.BackColor = coloreSfondo(editabile)
            fnToolTip(If(_stato.lstBlocchi.Count > 0, _stato.lstBlocchi.Values.First, ""))
        End If
    End Sub

#End Region

    ''' <summary>Suggerimento sull'editor (creato solo quando c'è qualcosa da dire).</summary>
    Private Sub fnToolTip(ByVal testo As String)
        If tt Is Nothing AndAlso testo = "" Then Exit Sub
        If tt Is Nothing Then tt = New ToolTip
        tt.SetToolTip(editor, testo)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso tt IsNot Nothing Then tt.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>All'ingresso mostra il motivo del blocco o l'errore nel messaggio del form.</summary>
    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        If _visualizzaMessaggio IsNot Nothing Then
            If _stato.lstBlocchi.Count > 0 Then
                _visualizzaMessaggio(_stato.lstBlocchi.Values.First)
            Else
                _visualizzaMessaggio(getErr.descr)
            End If
        End If
        RaiseEvent evEnter(Me, e)
    End Sub

End Class
