' Gives the client a facade over a server remote object and a store for per-control layout
' settings. clsRemObject implements iRemObject by wrapping each argument set in the matching
' clsRemObjectB parameter class and forwarding it to nsServer.clsRemObject, mostly together with
' app.user.ticket. It also hands out new record ids from blocks reserved on the server.
' clsSettingsGest gets its database, user and iRemObject through Unity property injection. It
' keeps settings in a local Settings.mdb file or, per user, in the _Settings table, and it saves
' table rows through the injected iRemObject.
Imports nsLogin.nsLogin
Imports nsControls
Imports nsPar
Imports ns._object
Imports nsClient.My.Resources
Imports System.Data.SqlClient
Imports nsServer
Imports Microsoft.Practices.Unity


''' <summary>
''' Contract for the client's server operations, so that consumers such as clsSettingsGest can
''' receive any implementation through injection.
''' </summary>
Public Interface iRemObject
    Function fnConnetti() As nsServer.clsRemObjectB.clsConnettiRis
    Function fnReadRecord(ByVal tabella As String, ByVal id As Long, ByVal lstPar As Dictionary(Of String, Object)) As clsRemObjectB.clsReadRecordRis
    Function fnNewRecord(ByVal nomeTabella As String, ByVal setDefault As Boolean, ByVal lstPar As Dictionary(Of String, Object)) As clsRemObjectB.clsNewRecordRis
    Function fnCopyRecord(ByVal tabella As String, ByVal id As Long, ByVal lstPar As Dictionary(Of String, Object)) As nsServer.clsRemObjectB.clsCopyRecordRis
    Function fnSaveRecord(ByVal dati As ns.nsDB.clsDati, ByRef datiRis As ns.nsDB.clsDati, ByVal lstPar As Dictionary(Of String, Object)) As clsFunzioniCustom.clsSalvaRis
    Function fnDeleteRecord(ByVal nomeTabella As String, ByVal id As Long, ByVal lstPar As Dictionary(Of String, Object)) As clsFunzioniCustom.clsEliminaRis
    Function fnReadDoc(ByVal id As Long) As clsRemObjectB.clsReadDocRis
    Function fnNewDoc(ByVal name As String, ByVal compress As Boolean, ByVal data As Byte()) As clsRemObjectB.clsNewDocRis
    Function fnSyncModelliFolder() As clsRemObjectB.clsSyncModelliFolderRis
    Function fnGetFile(ByVal fileName As String) As clsRemObjectB.clsGetFileRis
    Function fnNewId() As Long
    Function fnNewId(ByVal range As Integer) As Long
    Sub fnSendMail(ByVal mail As ns.ndMail.clsMail)
    Sub fnAggiornaListaUtenti()
    Function getConfig(ByVal key As String) As String
End Interface

Public Class clsRemObject
    Implements iRemObject
    ''' <summary>
    ''' Server object that every method of this class delegates to.
    ''' </summary>
    Friend myRO As nsServer.clsRemObject
    ''' <summary>
    ''' Next id to hand out from the reserved block, and the last id of that block; starting at 0
    ''' and -1 makes the first fnNewId call reserve a block.
    ''' </summary>
    Private myId As Long
    Private myMaxId As Long = -1
    Public Sub New(ByVal RO As nsServer.clsRemObject)
        myRO = RO
    End Sub

    Public Function fnConnetti() As nsServer.clsRemObjectB.clsConnettiRis Implements iRemObject.fnConnetti
        Return myRO.fnConnetti(Nothing)
    End Function


    Public Sub fnAggiornaListaUtenti() Implements iRemObject.fnAggiornaListaUtenti
        myRO.fnAggiornaListaUtenti()
    End Sub

    Public Function fnReadRecord(ByVal tabella As String, ByVal id As Long, ByVal lstPar As Dictionary(Of String, Object)) As clsRemObjectB.clsReadRecordRis Implements iRemObject.fnReadRecord
        Dim parIn As New clsRemObjectB.clsReadRecordPar(id, tabella, lstPar)
        ' The server call receives the current app.user.ticket along with the packed parameters;
        ' most other forwarding methods follow the same pattern.
        Dim ris As clsRemObjectB.clsReadRecordRis = myRO.fnReadRecord(app.user.ticket, parIn)
        Return ris
    End Function

    Public Function fnNewRecord(ByVal nomeTabella As String, ByVal setDefault As Boolean, ByVal lstPar As Dictionary(Of String, Object)) As clsRemObjectB.clsNewRecordRis Implements iRemObject.fnNewRecord
        Dim parIn As New clsRemObjectB.clsNewRecordPar(nomeTabella, setDefault, lstPar)
        Dim ris As clsRemObjectB.clsNewRecordRis = myRO.fnNewRecord(app.user.ticket, parIn)
        Return ris
    End Function
    Public Function fnCopyRecord(ByVal tabella As String, ByVal id As Long, ByVal lstPar As Dictionary(Of String, Object)) As clsRemObjectB.clsCopyRecordRis Implements iRemObject.fnCopyRecord
        Dim parIn As New clsRemObjectB.clsCopyRecordPar(id, tabella, lstPar)
        Dim ris As clsRemObjectB.clsCopyRecordRis = myRO.fnCopyRecord(app.user.ticket, parIn)
        Return ris

    End Function
    Public Function fnSaveRecord(ByVal dati As ns.nsDB.clsDati, ByRef datiRis As ns.nsDB.clsDati, ByVal lstPar As Dictionary(Of String, Object)) As nsServer.clsFunzioniCustom.clsSalvaRis Implements iRemObject.fnSaveRecord
        'verifico la validità
        Dim risV As nsServer.clsFunzioniCustom.clsSalvaRis
        ' Validation runs on the client against db first, so a row that fails it never reaches the
        ' server.
        risV = nsServer.clsDati_Client.fnVerifica(dati, db)
        ' Only the erroreValidazione2 outcome stops here; any other verification outcome still
        ' goes on to the server save, whose result is returned.
        If risV.esitoSalvataggio = nsServer.clsRemObjectB.enEsitoSalvataggio.erroreValidazione2 Then
            'Errore di validazione app
            Return risV
        End If
        Dim parIn As New clsRemObjectB.clsSaveRecordPar(dati, lstPar)
        Dim ris As clsFunzioniCustom.clsSalvaRis = myRO.fnSaveRecord(app.user.ticket, parIn)
        Return ris
    End Function
    Public Function fnDeleteRecord(ByVal nomeTabella As String, ByVal id As Long, ByVal lstPar As Dictionary(Of String, Object)) As clsFunzioniCustom.clsEliminaRis Implements iRemObject.fnDeleteRecord
        Dim parIn As New clsRemObjectB.clsDeleteRecordPar()
        parIn.nomeTabella = nomeTabella
        parIn.id = id
        parIn.lstPar = lstPar
        Dim ris As clsFunzioniCustom.clsEliminaRis = myRO.fnDeleteRecord(app.user.ticket, parIn)
        Return ris
    End Function

    Public Function fnReadDoc(ByVal id As Long) As nsServer.clsRemObjectB.clsReadDocRis Implements iRemObject.fnReadDoc
        Dim parIn As New clsRemObjectB.clsReadDocPar(id)
        Dim ris As clsRemObjectB.clsReadDocRis = myRO.fnReadDoc(app.user.ticket, parIn)
        Return ris
    End Function

    Public Function fnNewDoc(ByVal name As String, ByVal compress As Boolean, ByVal data() As Byte) As nsServer.clsRemObjectB.clsNewDocRis Implements iRemObject.fnNewDoc
        Dim parIn As New clsRemObjectB.clsNewDocPar(name, compress, data)
        Dim ris As clsRemObjectB.clsNewDocRis = myRO.fnNewDoc(app.user.ticket, parIn)
        Return ris
    End Function

    Friend Function fnSyncModelliFolder() As nsServer.clsRemObjectB.clsSyncModelliFolderRis Implements iRemObject.fnSyncModelliFolder
        ' Lists the local "modelli" folder under app.path and sends that list to the server, which
        ' decides what has to be synchronised.
        Dim lst As List(Of ns.A._clsAppoggio.clsFileInfo) = ns.ndIO.ndReadFolder(IO.Path.Combine(app.path, "modelli"), Nothing, Nothing)
        Dim parIn As New clsRemObjectB.clsSyncModelliFolderPar(lst, app.user.ticket)
        Dim ris As clsRemObjectB.clsSyncModelliFolderRis = myRO.fnSyncModelliFolder(app.user.ticket, parIn)
        Return ris
    End Function

    Public Function fnGetFile(ByVal fileName As String) As nsServer.clsRemObjectB.clsGetFileRis Implements iRemObject.fnGetFile
        Dim parIn As New clsRemObjectB.clsGetFilePar(fileName)
        ' Unlike the other forwarding methods, no ticket is passed with this request.
        Dim ris As clsRemObjectB.clsGetFileRis = myRO.fnGetFile(parIn)
        Return ris
    End Function

    ''' <summary>
    ''' Hands out ids one at a time from a block of 100 reserved on the server. For example, if the
    ''' server answers firstId=500, myMaxId becomes 599; calls then return 500, 501 and so on up to
    ''' 599, and the next call finds myId=600 &gt; 599 and reserves a new block.
    ''' </summary>
    Public Function fnNewId() As Long Implements iRemObject.fnNewId
        ' The lock keeps concurrent callers from getting the same id or reserving blocks twice.
        SyncLock Me
            If myId > myMaxId Then
                Dim par As New clsRemObjectB.clsRangeIdPar()
                par.range = 100
                Dim ris As clsRemObjectB.clsRangeIdRis = myRO.getRangeId(app.user.ticket, par)
                myMaxId = ris.firstId + par.range - 1
                myId = ris.firstId
            End If
            myId += 1
            Return myId - 1
        End SyncLock
    End Function

    ''' <summary>
    ''' Reserves a block of the requested size and returns only its firstId; the cached block used
    ''' by the parameterless overload is left untouched.
    ''' </summary>
    Public Function fnNewId(ByVal range As Integer) As Long Implements iRemObject.fnNewId
        SyncLock Me
            Dim par As New clsRemObjectB.clsRangeIdPar()
            par.range = range
            Dim ris As clsRemObjectB.clsRangeIdRis = myRO.getRangeId(app.user.ticket, par)
            Return ris.firstId
        End SyncLock
    End Function

    Public Sub fnSendMail(ByVal mail As ns.ndMail.clsMail) Implements iRemObject.fnSendMail
        Dim parIn As New clsRemObjectB.clsSendMailPar(mail)
        Dim ris As clsRemObjectB.clsSendMailRis = myRO.fnSendMail(app.user.ticket, parIn)
    End Sub

    Public Function getConfig(ByVal key As String) As String Implements iRemObject.getConfig
        Dim parIn As New clsRemObjectB.clsConfigPar(key)
        Dim ris As clsRemObjectB.clsConfigRis = myRO.getConfig(app.user.ticket, parIn)
        ' Returns only the value field of the server's answer for the key.
        Return ris.value
    End Function
End Class

''' <summary>
''' Implements iSettingsGest, storing each control's settings under a key built from its form's name
''' and its own name.
''' </summary>
Public Class clsSettingsGest
    Implements nsControls.iSettingsGest
    ''' <summary>
    ''' Local settings database in the application folder, used for isPrg users and as the base
    ''' layer in load.
    ''' </summary>
    Private _mdb As New ns.clsParMdb(IO.Path.Combine(app.path, "Settings.mdb"))
    Private _db As clsSqlDb_Tecnologia
    Private _user As nsControls.clsUserInfo
    Private _ro As iRemObject

    ''' <summary>
    ''' Filled by Unity property injection; save and load use _db, _user and _ro without checking
    ''' them, so they need the container to have built this object.
    ''' </summary>
    <Dependency()> _
    Public Property ndDb() As clsSqlDb_Tecnologia
        Get
            Return _db
        End Get
        Set(ByVal value As clsSqlDb_Tecnologia)
            _db = value
        End Set
    End Property
    <Dependency()> _
    Public Property ndUser() As nsControls.clsUserInfo
        Get
            Return _user
        End Get
        Set(ByVal value As nsControls.clsUserInfo)
            _user = value
        End Set
    End Property
    <Dependency()> _
    Public Property ndRo() As iRemObject
        Get
            Return _ro
        End Get
        Set(ByVal value As iRemObject)
            _ro = value
        End Set
    End Property

    'Deve restituire una chiave univoca che caratterizza l'utente ed il controllo
    Public Function getKey(ByVal ctl As System.Windows.Forms.Control) As String Implements nsControls.iSettingsGest.getKey
        'cerco il form padre
        Dim frm As System.Windows.Forms.Control = ctl
        ' Walks up the parent chain until it reaches the containing Form, so that the key reads
        ' like "frmOrdini.grid1".
        Do Until TypeOf frm Is System.Windows.Forms.Form
            frm = frm.Parent
        Loop
        Return frm.Name & "." & ctl.Name
    End Function
    Public Sub save(ByVal key As String, ByVal obj As nsControls.iSettings) Implements nsControls.iSettingsGest.save
        ' isPrg users write to the local mdb with get_settings(True); everyone else gets a row in
        ' _Settings keyed by user id and key.
        If app.user.isPrg Then
            Dim valore() As Byte = obj.get_settings(True)
            _mdb.ndWrite("valore", "settings", "chiave", key, valore)
        Else
            Dim valore() As Byte = obj.get_settings(False)
            ' The key is sent as a parameter, while the user id is a numeric value joined into the
            ' text.
            Dim cm As New SqlCommand("Select id from _Settings where id_users=" & _user.id & " and chiave=@chiave")
            cm.Parameters.AddWithValue("@chiave", key)
            ' When no row exists, nvl turns the Nothing result into 0, which leads to creating a
            ' new record.
            Dim id As Long = nvl(_db.fnExeScalar(cm), 0)
            Dim dati As ns.nsDB.clsDati
            If id > 0 Then
                'modifico
                dati = _db.fnReadRecordEx("_Settings", id, Nothing)
            Else
                ' New rows take their id from RO.fnNewId and get the user and key columns set
                ' before the value is written.
                dati = _db.fnNewRecordEx("_Settings", RO.fnNewId)
                dati.record("id_users") = _user.id
                dati.record("chiave") = key
            End If
            dati.record("valore") = valore
            ' The save goes through the remote object, so the client-side validation of
            ' fnSaveRecord runs first; any outcome other than salvato only shows a message and is
            ' not raised as an error.
            Dim risSal As clsFunzioniCustom.clsSalvaRis = _ro.fnSaveRecord(dati, dati, Nothing)
            If risSal.esitoSalvataggio <> clsRemObjectB.enEsitoSalvataggio.salvato Then
                MsgBox("Salvataggio aspetto non riuscito", MsgBoxStyle.Critical, "Errore")
            End If
        End If
    End Sub
    Public Sub load(ByVal key As String, ByVal obj As nsControls.iSettings, Optional ByVal onlyAdmin As Boolean = False) Implements nsControls.iSettingsGest.load
        ' The local mdb value is always applied first with set_settings(True), as a base layer.
        obj.set_settings(True, _mdb.ndRead("valore", "settings", "chiave", key))
        ' Unless onlyAdmin is set or the user is isPrg, the user's own _Settings value is then
        ' applied with set_settings(False) on top of the local one.
        If onlyAdmin = False AndAlso app.user.isPrg = False Then
            Dim cm As New SqlCommand("select valore from _Settings where id_users=" & _user.id & " and chiave=@chiave")
            cm.Parameters.AddWithValue("@chiave", key)
            obj.set_settings(False, _db.fnExeScalar(cm))
        End If
    End Sub
End Class
