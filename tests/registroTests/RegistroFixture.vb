Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' The server program (ZENLEVIO.exe, from a copy of its folder, on this project's port) run in an application domain
''' of its own inside this process, so that the test can set the customer's code in the server's in-memory config:
''' saving a formulario checks it, and no shipped config holds one. Then the client program's start steps
''' (frmAvvio, its default instance) behind the launcher check, as ClientFixture and ClientProgramTests do, and the
''' real login; the Office stand-in prints into a folder of this fixture.
''' </summary>
Public Class RegistroFixture
    Implements IDisposable

    ''' <summary>A customer code that ZENLEVIO's ndGetScadenza knows.</summary>
    Public Const codiceCliente As String = "demoND184362012"
    Private server As AppDomain
    Public ReadOnly stampe As String = Path.Combine(Path.GetTempPath(), "stampe" & porta.numero)
    Public avvio As nsRifiutiP.frmAvvio

    Public Sub New()
        Dim cartellaServer As String = ClientFixture.fnCartellaServer()
        ' this assembly beside the server's, for fnCodiceCliente in the server's domain
        File.Copy(GetType(RegistroFixture).Assembly.Location, Path.Combine(cartellaServer, Path.GetFileName(GetType(RegistroFixture).Assembly.Location)), True)
        server = AppDomain.CreateDomain("server" & porta.numero, Nothing, New AppDomainSetup With {.ApplicationBase = cartellaServer, .ConfigurationFile = Path.Combine(cartellaServer, "ZENLEVIO.exe.config")})
        Dim errore As Exception = Nothing
        Dim th As New Threading.Thread(Sub()
                                           Try
                                               server.ExecuteAssembly(Path.Combine(cartellaServer, "ZENLEVIO.exe"), {"/service"})
                                           Catch ex As Exception
                                               errore = ex
                                           End Try
                                       End Sub) With {.IsBackground = True}
        th.Start()
        ClientFixture.fnAttendiServer(Function() errore)
        server.DoCallBack(AddressOf clsServer.fnCodiceCliente)

        Environment.SetEnvironmentVariable("OFFICE_STAMPE", stampe)
        ClientFixture.fnFileClient()
        avvio = fnAvvia("Amministratore", "admin")
    End Sub

    Private Shared Function fnPasso(f As Object, nome As String) As Object
        Return f.GetType.GetMethod(nome, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, Nothing)
    End Function

    ''' <summary>
    ''' frmAvvio's start steps on its default instance (the one the program's forms name), the config read behind
    ''' the launcher check, and the login through the login form; the expiry notice is confirmed, and the quit it
    ''' asks for is taken off the queue.
    ''' </summary>
    Public Function fnAvvia(user As String, pwd As String) As nsRifiutiP.frmAvvio
        Dim asm = GetType(nsRifiutiP.frmAvvio).Assembly
        Dim forms = asm.GetType("nsRifiutiP.My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing)
        Dim f As nsRifiutiP.frmAvvio = forms.GetType.GetProperty("frmAvvio").GetValue(forms)
        fnPasso(f, "fnRegisterType")
        Dim app = ns._Modulo.ui.Resolve(Of nsClient.clsApp)()
        nsClient.modAvvio.app = app
        app.config.ndLoad(Path.Combine(app.path, "_configClient.txt"))
        app.mdb = New ns.nsDB.clsMdbDb(Path.Combine(app.path, "db.mdb"), False)
        asm.GetType("nsRifiutiP.modAvvio").GetField("app").SetValue(Nothing, app)
        fnPasso(f, "fnInitializeApplicationConnect")
        If Not ClientFixture.fnLogin(user, pwd, Sub() fnPasso(f, "fnLogin")) Then Throw New Exception("login")
        ' the main window as the user sees it; its start timer (the steps above) is stopped before it fires
        f.Show()
        DirectCast(GetType(nsClient.frmModelloAvvio).GetProperty("tmrAvvio", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), Timer).Enabled = False
        Return f
    End Function

    ''' <summary>The customer's code in the server's in-memory config, or none (as in the shipped config).</summary>
    Public Sub fnCodiceCliente(presente As Boolean)
        If presente Then server.DoCallBack(AddressOf clsServer.fnCodiceCliente) Else server.DoCallBack(AddressOf clsServer.fnSenzaCodice)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>What runs in the server's domain (a class of its own, whose fields name no client type).</summary>
Public Class clsServer
    ''' <summary>The customer's code in the server's in-memory config.</summary>
    Public Shared Sub fnCodiceCliente()
        nsServer.modAvvio.config("codiceCliente") = RegistroFixture.codiceCliente
    End Sub

    Public Shared Sub fnSenzaCodice()
        nsServer.modAvvio.config.ndLstItem.Remove("codiceCliente")
    End Sub
End Class

<CollectionDefinition("client")>
Public Class RegistroCollection
    Implements ICollectionFixture(Of RegistroFixture)
End Class
