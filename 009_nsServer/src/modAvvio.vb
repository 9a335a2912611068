Imports System

Imports System.IO

Imports System.Collections.Generic

Imports System.Data.OleDb
Imports System.Data.SqlClient


Imports System.Web
Imports System.Web.Mail
Imports System.Web.Services
Imports System.Web.Hosting


Imports Microsoft.VisualBasic

Imports System.Reflection

Imports System.EventArgs

Imports System.Runtime.Remoting


Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting.Channels.Http
Imports System.Runtime.Remoting.Channels.Ipc

Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary


Imports ns.nsAppoggio._Appoggio

Imports ns
Imports ns.A
Imports ns.nsLog
Imports ns.nsDB

Public Module modAvvio

    Private Const _configFile As String = "_configServer.txt"
    ''' <summary>
    ''' Folder under the application path whose files are published to clients by the file-sync
    ''' object.
    ''' </summary>
    Friend Const _clientUpdateFolder As String = "_clientUpdate"
    Private Const _clientUpdateURI As String = "fileSync"
    ''' <summary>
    ''' Remoting URIs under which the file-sync object and clsRemObject are published on the TCP
    ''' channel.
    ''' </summary>
    Private Const _remObjectURI As String = "remObject"

    Public config As New clsParTxt

    Public app As clsApp

    Public db As clsSqlDb_Server
    Public remObject As clsRemObject

    Public log As clsLogManager

    Friend _FC As New clsFunzioniCustom()
    Friend _OpStandard As IOpStandard

    ''' <summary>
    ''' Set by the clsRemObject constructor, so tickets cannot be validated until fnCreaRemObject
    ''' has run.
    ''' </summary>
    Friend _TicketGest As clsTicketGest

    Private fileSync As ns.nsAppoggio._Appoggio.clsFileSync

    Public lockSeriale As New Object

    ''' <summary>
    ''' The assembly of the custom classes (clsOpStandard, cls&lt;table&gt;) handed to start by the server
    ''' program; Nothing when they are read from FP.dll.
    ''' </summary>
    Friend _asmCustom As Assembly

    ''' <summary>
    ''' Start of a server program that holds the custom classes itself. With /service, or with no
    ''' display to show the window on, the server runs until the process is stopped.
    ''' </summary>
    Public Sub start(args() As String, asm As Assembly)
        _asmCustom = asm
        log = New clsLogManager("ndServer", New iLogWriter() {New clsLogToWindowsEvent(enLogEntryType.Verbose)})
        log.ndWriteInAllLogWriter(enLogEntryType.Information, "server form starting", "", "")
        ' Service mode is chosen by a "/service" argument, or on Unix when DISPLAY is unset. With
        ' no dialog to block, the thread then sleeps forever so the process keeps serving.
        Dim blnService As Boolean = args.Contains("/service") OrElse (Environment.OSVersion.Platform = PlatformID.Unix AndAlso String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")))
        start(blnService)
        If blnService Then Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
    ''' <summary>
    ''' Entry point that always starts in window mode, with the custom classes loaded from FP.dll.
    ''' </summary>
    Public Sub main()
        log = New clsLogManager("ndServer", New iLogWriter() {New clsLogToWindowsEvent(enLogEntryType.Verbose)})

        log.ndWriteInAllLogWriter(enLogEntryType.Information, "server form starting", "", "")
        start(False)
    End Sub

    ''' <summary>
    ''' Inizializzazione
    ''' </summary>
    Public Sub start(ByVal blnService As Boolean)

        ' The order matters: custom classes are created first so they can register types, clsApp
        ' is resolved after registration, and config is loaded before any config item is read.
        log.ndWriteOpStart("AvvioServerTecnologia", "")

        fnCreaOpStandard()

        fnRegisterType()
        _OpStandard.fnRegisterType()


        ' clsApp is registered with a container-controlled lifetime, so this returns the single
        ' shared instance.
        app = _Modulo.ui.Resolve(Of clsApp)()

        config.ndLoad(Path.Combine(app.appPath, _configFile))

        log.ndSource = config.item("nomeServizio")

        db = New clsSqlDb_Server(config.item("istanza"), config.item("database"), config.item("user"), config.item("pwd"), 5, 50)

        db.initialize()
        ' RegisterInstance makes this already-initialized object the one returned for iDatiGest,
        ' instead of a new instance of the registered type.
        _Modulo.ui.BuildUp(db)
        _Modulo.ui.RegisterInstance(Of ns.nsDB.iDatiGest)(db)

        ' The database log writer is added only when a _log table exists, and it uses its own
        ' connection object.
        If db.lstTab.ContainsKey("_log") Then
            Dim dsLogger As New clsDbSql(config.item("istanza"), config.item("database"), config.item("user"), config.item("pwd"), 1, 10)
            Dim logSql As New clsLogToDbSql(enLogEntryType.Metrics, dsLogger, "_log")
            log.ndAddLogWriter(logSql)
        End If

        Dim versioneSQLServer As String = config.item("versioneSqlServer")
        ' When the version is set to "2005", the definition refresh is skipped; any other value
        ' refreshes all object types.
        If versioneSQLServer = "2005" Then
            'non faccio refresh perchè su sql server 2005 è troppo lento (anche senza passare il tipo di oggetto)
            '[è possibile che il problema sia dovuto a problemi di tcp e sia stato risolto]
        Else
            log.ndWriteOpStart("db.ndRefreshDefinition", "")
            Using cn = db.fnOpenCn
                db.ndRefreshDefinition(cn, _SqlConnection.enSqlObjType.All)
            End Using
            log.ndWriteOpEnd("db.ndRefreshDefinition", "")

        End If

        ' With custom errors off, remote callers receive full exception details; a
        ' RemotingException from this setter is ignored so startup continues.
        Try
            RemotingConfiguration.CustomErrorsMode = CustomErrorsModes.Off
        Catch ex As RemotingException

        End Try

        Dim nomeChannel As String = config.item("nomeServizio") & "Channel"
        ' The channel is built once per process from "portaServer" and "<nomeServizio>Channel",
        ' and is registered only if no channel has that name, so a repeated start does not
        ' register it twice.
        If IsNothing(channel) Then
            Dim props As New Dictionary(Of String, String)
            props.Add("port", CInt(config.item("portaServer")).ToString)
            props.Add("name", nomeChannel)
            channel = New TcpChannel(props, Nothing, Nothing)
        End If
        If IsNothing(ChannelServices.GetChannel(nomeChannel)) Then ChannelServices.RegisterChannel(channel, False)

        Dim clientUpdateFolder As String = Path.Combine(app.appPath, _clientUpdateFolder)

        ' The file-sync object is published before the remote object, and the default data and
        ' custom setup run after both.
        fnCreaClientUpdate(_clientUpdateURI, clientUpdateFolder)
        fnCreaRemObject(_remObjectURI)

        fnInitializeApplication()

        ' The extra raw TCP listener starts only when "portaServerTcp" is configured.
        If config.ndContainsKey("portaServerTcp") Then
            Dim portaServerTcp As Integer = CInt(config.item("portaServerTcp"))
            app.ndTcp = New ns.clsTcpListener(Of Int32)(portaServerTcp)
        End If

        ' ShowDialog blocks until the window is closed.
        If Not blnService Then frmAvvio.ShowDialog()

    End Sub

    Private Sub fnRegisterType()

        ' Container-controlled lifetimes make iDatiGest and clsApp resolve to one shared instance
        ' each.
        _Modulo.ui.RegisterType(Of ns.nsDB.iDatiGest, clsSqlDb_Server)(New Unity.Lifetime.ContainerControlledLifetimeManager())
        _Modulo.ui.RegisterType(Of nsControls.clsUserInfo, clsUserInfo)()

        _Modulo.ui.RegisterType(Of clsApp, clsApp)(New Unity.Lifetime.ContainerControlledLifetimeManager())

    End Sub

    Private Sub fnInitializeApplication()
        Dim existingRecords As Integer
        Dim lstCodeConst As String = "(50,100)"

        'inizializzazione default
        existingRecords = CInt(db.fnExeScalar("Select count(*) from _list where nameList='statoImpegno' and code in " & lstCodeConst))
        ' Unless exactly two matching rows exist (for example one is missing or duplicated), both
        ' codes are deleted and reinserted with new ids.
        If existingRecords <> 2 Then
            db.fnExeNonQuery("Delete from _list where nameList='statoImpegno' and code in " & lstCodeConst)
            db.fnExeNonQuery("Insert into _list (id,nameList,code,value) values (" & db.fnNewId() & ",'statoImpegno',50,'Annullato')")
            db.fnExeNonQuery("Insert into _list (id,nameList,code,value) values (" & db.fnNewId() & ",'statoImpegno',100,'Completato')")
        End If

        ' Ends the AvvioServerTecnologia operation opened in start, before the custom
        ' initialization is logged separately.
        log.ndWriteOpEnd("AvvioServerTecnologia", "")
        log.ndWriteOpStart("AvvioServerCustom", "")
        _OpStandard.fnInitializeApplication()
        log.ndWriteOpEnd("AvvioServerCustom", "")

    End Sub

    

    Private Sub fnCreaOpStandard()
        Dim OpClassName As String = "FP.clsOpStandard"
        Try
            If Not IsNothing(_asmCustom) Then
                ' The class name is derived from the assembly's simple name, for example
                ' "Foo.clsOpStandard", and looked up ignoring case.
                _OpStandard = _asmCustom.CreateInstance(_asmCustom.GetName.Name & ".clsOpStandard", True)
                Return
            End If
            ' Without a supplied assembly, FP.clsOpStandard is loaded from FP.dll in the
            ' application folder.
            _OpStandard = AppDomain.CurrentDomain.CreateInstanceFromAndUnwrap(My.Application.Info.DirectoryPath & "\FP.dll", OpClassName, True, BindingFlags.Default, Nothing, Nothing, Nothing, Nothing, Nothing)
        Catch ex As Exception
            ' A failure on either path is reported with this same message.
            Throw New Exception("Creazione classe personalizzata non riuscita (" & OpClassName & " in libreria FP" & ")")
        End Try
    End Sub

    Private Sub fnCreaClientUpdate(ByVal URI As String, ByVal clientUpdateFolder As String)
        ' The static ObjRef makes the sync and publishing happen only once per process, even if
        ' start runs again.
        Static refFileSync As Runtime.Remoting.ObjRef = Nothing

        If IsNothing(refFileSync) Then
            ' Models are synced first so the published file list already includes the updated
            ' modelli folder.
            fnSyncModelliServerFolder(clientUpdateFolder)
            fileSync = New ns.nsAppoggio._Appoggio.clsFileSync(clientUpdateFolder)
            fileSync.listaFileOrigine = fnLeggiFile(clientUpdateFolder, AddressOf fnIncludiFile, AddressOf fnIncludiCartella)
            refFileSync = RemotingServices.Marshal(fileSync, URI)
        End If
    End Sub

    Public Function fnIncludiFile(ByVal fi As FileInfo, ByVal relativeFileName As String) As Boolean
        If ns.nsGen._string.fnEquals(relativeFileName, "_configClient.txt") Then
            Return False
        ElseIf ns.nsGen._string.fnEquals(relativeFileName, "db.ldb") Then
            Return False
        ElseIf ns.nsGen._string.fnEquals(relativeFileName, "settings.ldb") Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function fnIncludiCartella(ByVal di As DirectoryInfo, ByVal relativePath As String) As Boolean
        ' Compares di.Name, so folders with these names are excluded at any depth.
        If ns.nsGen._string.fnEquals(di.Name, ".svn") Then
            Return False
        ElseIf ns.nsGen._string.fnEquals(di.Name, "modelliSrc") Then
            Return False
        ElseIf ns.nsGen._string.fnEquals(di.Name, "modelli_nostri") Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub fnCreaRemObject(ByVal URI As String)
        Static refRemObject As Runtime.Remoting.ObjRef = Nothing

        If IsNothing(refRemObject) Then
            ' Creating the object also resets the ticket manager and loads the login list, and it
            ' needs db to be initialized.
            remObject = New clsRemObject(db)
            refRemObject = RemotingServices.Marshal(remObject, URI)
        End If
    End Sub

    Public Sub inizioOperazioneClient(ticket As clsTicket)
        ' A ticket the current manager does not know, such as one from before a restart, raises
        ' clsServerRestartedException.
        If _TicketGest.fnIsValid(ticket) Then Return
        Throw New clsServerRestartedException("Il server è stato riavviato (è possibile che siano presenti aggiornamenti)." & vbCrLf & "Il programma verrà riavviato.", "", "Public Sub inizioOperazioneClient(ByVal ticket As clsTicket)", My.Computer.Name, "clsServerRestartedException")
    End Sub

    ''' <summary>
    ''' Always ends by throwing; other exceptions are copied into a clsCustomException with this
    ''' machine's name and the original type name.
    ''' </summary>
    Public Sub terminaConErrore(ByVal ex As Exception, ByVal op As String)
        Dim ce As clsCustomException

        If TypeOf ex Is clsCustomException Then
            ce = DirectCast(ex, clsCustomException)
        Else
            ce = New clsCustomException(ex.Message, ex.StackTrace, ex.Source, My.Computer.Name, ex.GetType.FullName)
        End If

        Try
            ' The Windows event log is written only outside debug mode; restarts are logged as
            ' Information and everything else as Error.
            If Not app.debugMode Then
                If TypeOf ex Is clsServerRestartedException Then
                    EventLog.WriteEntry(config.item("nomeServizio"), op & vbCrLf & ex.ToString, EventLogEntryType.Information)
                Else
                    EventLog.WriteEntry(config.item("nomeServizio"), op & vbCrLf & ex.ToString, EventLogEntryType.Error)
                End If
            End If
        Catch exE As Exception
            ' If the event log write fails, the reason is appended to the message the caller
            ' receives instead of being lost.
            ce.setMessage(ce.Message & vbCrLf & "Impossibile scrivere nel log di windows (lato server); verificare che nel file config sia presente la chiave 'nomeServizio'." & vbCrLf & _
                          "Altri dettagli: " & exE.Message)
        End Try

        Throw ce
    End Sub

    ''' <summary>
    ''' Shared across calls to start, so the channel object is created only once.
    ''' </summary>
    Private channel As Tcp.TcpChannel = Nothing

    ''' <summary>
    ''' aggiorno la cartella modelli con le eventuali novità presenti in modelliSrc (se ci sono)
    ''' </summary>
    ''' <param name="clientUpdateFolder"></param>
    ''' <remarks></remarks>
    Public Sub fnSyncModelliServerFolder(ByVal clientUpdateFolder As String)
        Dim lstCheckDiff As List(Of _clsAppoggio.clsCheckDiffRis)
        Dim lstModelliSrc As List(Of _clsAppoggio.clsFileInfo)

        Dim cartellaModelli As String = Path.Combine(clientUpdateFolder, "modelliSrc")

        ' Nothing happens when modelliSrc is absent.
        If Not Directory.Exists(cartellaModelli) Then Return

        lstModelliSrc = ndIO.ndReadFolder(cartellaModelli, Nothing, AddressOf ndLeggiCartella)

        Dim cartellaDest As String = Path.Combine(clientUpdateFolder, "modelli")
        Dim lstModelli As List(Of _clsAppoggio.clsFileInfo) = ndIO.ndReadFolder(cartellaDest, Nothing, Nothing)

        lstCheckDiff = ndIO.ndCheckDiff(lstModelliSrc, lstModelli)

        For Each chkDiffRis As _clsAppoggio.clsCheckDiffRis In lstCheckDiff
            ' Files that exist only in modelli are left in place; new or changed source files are
            ' copied over.
            If chkDiffRis.ndDiff = ndEnum.enCheckDiff.deleted Then Continue For
            Dim contenutoFile As Byte() = ndIO.ndReadFile(Path.Combine(cartellaModelli, chkDiffRis.ndFile.nome))
            Dim pathFileDest As String = Path.Combine(cartellaDest, chkDiffRis.ndFile.nome)
            ndIO.ndWriteFile(pathFileDest, contenutoFile, True)
            Dim fi As New FileInfo(pathFileDest)
            ' Copying the source's modification time onto the copy makes the two files look the
            ' same on the next comparison.
            fi.LastWriteTime = chkDiffRis.ndFile.dataUltimaModifica
        Next
        If lstCheckDiff.Count > 0 Then
            ' On the first call from fnCreaClientUpdate, fileSync is still Nothing, and the file
            ' list is built right after that call instead.
            If Not IsNothing(fileSync) Then fileSync.listaFileOrigine = ns.nsAppoggio._Appoggio.fnLeggiFile(clientUpdateFolder, AddressOf fnIncludiFile, AddressOf fnIncludiCartella)
        End If
    End Sub


    Private Function ndLeggiCartella(di As DirectoryInfo, relPath As String) As Boolean
        ' Matches only a folder whose relative path is exactly ".svn", which is the one directly
        ' inside modelliSrc.
        If relPath.Equals(".svn", StringComparison.OrdinalIgnoreCase) Then Return False
        Return True
    End Function

End Module
