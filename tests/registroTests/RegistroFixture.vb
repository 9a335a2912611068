Imports System.IO
Imports System.Net.Sockets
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
    Public ReadOnly cartella As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly stampe As String = Path.Combine(Path.GetTempPath(), "stampe" & porta.numero)
    Public avvio As nsRifiutiP.frmAvvio

    Public Sub New()
        Dim cartellaServer As String = Path.Combine(Path.GetTempPath(), "server" & porta.numero)
        Dim origine As String = Path.GetFullPath(Path.Combine(cartella, "..", "..", "..", "..", "..", "005_ZENLEVIO", "src", "bin", "Debug", "net48"))
        For Each f In Directory.GetFiles(origine, "*", SearchOption.AllDirectories)
            Dim dest As String = Path.Combine(cartellaServer, f.Substring(origine.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(dest))
            File.Copy(f, dest, True)
        Next
        Directory.CreateDirectory(Path.Combine(cartellaServer, "_clientUpdate", "modelli"))
        Dim config As String = Path.Combine(cartellaServer, "_configServer.txt")
        File.WriteAllText(config, File.ReadAllText(config).Replace("8085", porta.numero.ToString))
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
        For i = 1 To 150
            If Not IsNothing(errore) Then Throw New Exception("server", errore)
            Try
                Using c As New TcpClient("127.0.0.1", porta.numero)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(200)
            End Try
        Next
        server.DoCallBack(AddressOf clsServer.fnCodiceCliente)

        Environment.SetEnvironmentVariable("OFFICE_STAMPE", stampe)
        Dim src As String = Path.Combine(cartella, "..", "..", "..", "..", "..", "008_nsRifiutiP", "src")
        For Each f In {"db.mdb.sql", "Settings.mdb.sql"}
            If Not File.Exists(Path.Combine(cartella, f)) Then File.Copy(Path.Combine(src, f), Path.Combine(cartella, f))
        Next
        File.WriteAllText(Path.Combine(cartella, "_configClient.txt"), "nomeServer = 127.0.0.1" & vbCrLf & "portaServer = " & porta.numero & vbCrLf)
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
        Dim fatto As Boolean = False
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each frm As Form In Application.OpenForms
                                   If TypeOf frm Is nsLogin.frmLogin AndAlso Not fatto Then
                                       fatto = True
                                       frm.Controls.Find("cmbUtente", True)(0).Text = user
                                       frm.Controls.Find("txtPassword", True)(0).Text = pwd
                                       DirectCast(frm.Controls.Find("OK", True)(0), Button).PerformClick()
                                       Exit For
                                   ElseIf fatto AndAlso frm.GetType.Name = "MessageBoxForm" Then
                                       frm.Close()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            fnPasso(f, "fnLogin")
            Application.DoEvents()
        Finally
            t.Stop()
        End Try
        If nsClient.modAvvio.app.user.id <= 0 Then Throw New Exception("login")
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
