Imports System.Reflection

Imports Microsoft.Practices.Unity
Imports ns
Imports ns.ndGen
Imports ns.nsDB
Imports nsControls
Imports nsServer
Imports nsCheckDB
Imports nsLogin

Public Module modAvvio

	''' <summary>
	''' Both file names are combined with app.path when they are loaded.
	''' </summary>
	Private Const _configFile = "_configClient.txt"
	Private Const _mdbFile = "db.mdb"
	''' <summary>
	''' Module-wide state shared by the whole client. app is set in
	''' fnInitializeApplicationReadConfig, and RO and db are set in fnInitializeApplicationConnect.
	''' </summary>
	Public app As clsApp
	Public RO As iRemObject
	Public db As clsSqlDb_Client

	''' <summary>
	''' Must run after fnInitializeApplicationConnect, because it reads app.user.ticket and casts RO
	''' to clsRemObject. It returns True only when the dialog gives a result with autorizzato set,
	''' and in that case copies the user id and name into app.user.
	''' </summary>
	Public Function fnLogin(ByVal frmAvvio As Form) As Boolean
		Dim frmLogin As frmLogin
		Dim loginPar As New Dictionary(Of String, Object)(New clsCaseInsensitiveEqualityComparer)
		Dim ris As Boolean

		If app.config.ndLstItem.ContainsKey("defaultUser") Then
			loginPar.Add("defaultUser", app.config("defaultUser"))
		End If
		loginPar.Add("ticket", app.user.ticket)
		frmLogin = New frmLogin(CType(RO, clsRemObject).myRO, app.user.lstLogin, loginPar)
		frmLogin.ShowDialog(frmAvvio)
		If IsNothing(frmLogin.ris) OrElse Not frmLogin.ris.autorizzato Then
			ris = False
		Else
			app.user.id = frmLogin.ris.userInfo.id
			app.user.userName = frmLogin.ris.userInfo.userName
			ris = True
		End If
		Return ris
	End Function

	''' <summary>
	''' Every mapping except iDataSource uses ContainerControlledLifetimeManager, so each of them
	''' gives back one kept instance; iDataSource gives a new clsDataSourceSQL on each Resolve.
	''' </summary>
	Public Sub fnRegisterType()
		_Modulo.ui.RegisterType(Of nsDB.clsSqlDb, clsSqlDb_Client)(New ContainerControlledLifetimeManager())
		_Modulo.ui.RegisterType(Of nsServer.clsSqlDb_Tecnologia, clsSqlDb_Client)(New ContainerControlledLifetimeManager())
		_Modulo.ui.RegisterType(Of iSettingsGest, clsSettingsGest)(New ContainerControlledLifetimeManager())
		_Modulo.ui.RegisterType(Of nsControls.clsDocGest, clsDocGest)(New ContainerControlledLifetimeManager())
		_Modulo.ui.RegisterType(Of clsDocGest, clsDocGest)(New ContainerControlledLifetimeManager())
		_Modulo.ui.RegisterType(Of nsControls.clsUserInfo, clsUserInfo)(New ContainerControlledLifetimeManager())
		_Modulo.ui.RegisterType(Of clsUserInfo, clsUserInfo)(New ContainerControlledLifetimeManager())
		_Modulo.ui.RegisterType(Of iRemObject, clsRemObject)(New ContainerControlledLifetimeManager())
		_Modulo.ui.RegisterType(Of clsApp, clsApp)(New ContainerControlledLifetimeManager())
		_Modulo.ui.RegisterType(Of iDataSource, clsDataSourceSQL)()
		_Modulo.ui.RegisterType(Of iDatiGest, clsSqlDb_Client)(New ContainerControlledLifetimeManager())
	End Sub

	Public Sub fnInitializeApplicationReadConfig()
		' The handlers are attached before anything else runs, so exceptions thrown later on the
		' UI thread reach fnThreadException.
		AddHandler Application.ApplicationExit, AddressOf fnApplicationExit
		AddHandler Application.ThreadException, AddressOf fnThreadException

		app = _Modulo.ui.Resolve(Of clsApp)()

		' -- ckeck che file non sia stato eseguito direttamente
		If app(1) <> "23" Then
			MsgBox("File non eseguibile direttamente; eseguire il file " + app.name.Substring(2))
			Application.Exit()
			Environment.Exit(0)
		End If

		' -- carico file config
		app.config.ndLoad(IO.Path.Combine(app.path, _configFile))
		' -- carico mmdb
		app.mdb = New clsMdbDb(IO.Path.Combine(app.path, _mdbFile), False)
	End Sub

	Public Sub fnInitializeApplicationConnect()
		Dim tipoRemObjB As Type = GetType(nsServer.clsRemObject)
		Dim infoConnRis As clsRemObjectB.clsConnettiRis
		Dim istanza As String
		Dim mars As Boolean
		Dim portaServerTcp As String
		Dim pwd As String

		RO = New clsRemObject(CType(System.Runtime.Remoting.RemotingServices.Connect(tipoRemObjB, "tcp://" + app.config("nomeServer") + ":" + app.config("portaServer") + "/remObject"), nsServer.clsRemObject))
		_Modulo.ui.BuildUp(RO)
		System.Threading.Thread.Sleep(1000)

		' -- apro connessione remota e ricevo connection string del serverSql
		infoConnRis = RO.fnConnetti
		app.user = _Modulo.ui.Resolve(Of clsUserInfo)()
		' Registering this object makes later resolves of nsControls.clsUserInfo return the same
		' user object.
		_Modulo.ui.RegisterInstance(Of nsControls.clsUserInfo)(app.user)
		app.user.fnInitialize(-1, "", infoConnRis.ticket, infoConnRis.lstLogin)
		pwd = _byteArray.ndToStr(_byteArray.ndDecrypt(infoConnRis.infoDb.pwdCrypt), ndEnum.enTextEncoding.UTF8)

		' -- imposto nome database
		istanza = infoConnRis.infoDb.istanza
		' A non-empty "istanza" value in the config overrides the instance name sent by the
		' server.
		If app.config.ndLstItem.ContainsKey("istanza") AndAlso app.config("istanza") <> "" Then
			istanza = CStr(app.config("istanza"))
		End If

		' -- imposto MarsConnection
		mars = True
		' MARS stays on unless the config key "mars" converts to 0; CLng throws if the value is
		' not numeric.
		If app.config.ndLstItem.ContainsKey("mars") AndAlso CLng(app.config("mars")) = 0 Then
			mars = False
		End If

		' -- generazione db
		db = _Modulo.ui.BuildUp(New clsSqlDb_Client(istanza, infoConnRis.infoDb.database, infoConnRis.infoDb.user, pwd, 5, 10, mars))

		' These are resolved after db is built.
		app.settings = _Modulo.ui.Resolve(Of iSettingsGest)()
		app.doc = _Modulo.ui.Resolve(Of clsDocGest)()

		' -- se parametrizzato attivo il canale TCP
		portaServerTcp = RO.getConfig("portaServerTcp")
		' The TCP client is created only when the server returns a non-empty "portaServerTcp"
		' value. It uses the configured server name and the session ticket.
		If portaServerTcp <> "" Then
			app.ndTcp = New clsTcpClient(Of Integer)(CStr(app.config("nomeServer")), CInt(portaServerTcp), app.user.ticket.nTicket)
		End If

	End Sub

	' -- chiude applicazione
	Private Sub fnApplicationExit(ByVal sender As Object, ByVal e As System.EventArgs)

	End Sub

	''' <summary>
	''' Picks a message by exception type: server-restart, other clsCustomException,
	''' SocketException, or anything else. On a server restart it starts the executable of the same
	''' name minus its first two characters, from the same folder. In every case it then asks
	''' whether to exit.
	''' </summary>
	Private Sub fnThreadException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
		Dim exC As clsCustomException
		Dim exS As clsServerRestartedException
		Dim ris As enMsgButton
		Dim fi As IO.FileInfo
		Dim nomeFileExe As String

		' -- gestione eccezione generata lato server
		exC = TryCast(e.Exception, clsCustomException)
		If Not exC Is Nothing Then
			' -- eccezione di tipo server è stato riavviato
			exS = TryCast(e.Exception, clsServerRestartedException)
			If Not exS Is Nothing Then
				app.msgBox(e.Exception.Message, enMsgType.attenzione, enMsgButton.Ok)
				fi = New IO.FileInfo(Application.ExecutablePath)
				nomeFileExe = fi.DirectoryName
				nomeFileExe = IO.Path.Combine(nomeFileExe, fi.Name.Substring(2))
				Application.Exit()
				Process.Start(nomeFileExe)
			Else
				' -- eccezione server generica
				app.msgBox("Si è verificato un errore lato server non gestito. Per maggiori informazioni premere il tasto 'Dettagli'", e.Exception.ToString, enMsgType.errore, enMsgButton.Ok)
			End If
		Else
			If TypeOf e.Exception Is Net.Sockets.SocketException Then
				app.msgBox("Al momento il server non risulta raggiungibile; verificare la connessione di rete/internet e che il server sia avviato", e.Exception.ToString, enMsgType.errore, enMsgButton.Ok)
			Else
				' -- eccezione lato client
				app.msgBox("Si è verificato un errore lato client non gestito. Per maggiori informazioni premere il tasto 'Dettagli'", e.Exception.ToString, enMsgType.errore, enMsgButton.Ok)
			End If
		End If
		ris = app.msgBox("Si vuole uscire?", enMsgType.domanda, enMsgButton.YesNo).button
		If ris = enMsgButton.Yes Then
			Application.Exit()
		End If
	End Sub

End Module
