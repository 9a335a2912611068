Imports System.IO
Imports System.Reflection
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' The server program started as a user starts it (mono ZENLEVIO.exe in its folder), and the client
''' framework started in this process behind the launcher check: its types registered, its config
''' read, connected to the server, and logged in through the login form.
''' </summary>
Public Class ClientFixture
    Implements IDisposable

    Private server As Process

    Public Sub New()
        server = Process.Start(New ProcessStartInfo("mono", "ZENLEVIO.exe /service") With {.WorkingDirectory = fnCartellaServer(), .UseShellExecute = False})
        fnAttendiServer()
        fnFileClient()

        nsClient.modAvvio.fnRegisterType()
        nsClient.modAvvio.app = ns._Modulo.ui.Resolve(Of nsClient.clsApp)()
        nsClient.modAvvio.app.config.ndLoad(Path.Combine(nsClient.modAvvio.app.path, "_configClient.txt"))
        nsClient.modAvvio.app.mdb = New ns.nsDB.clsMdbDb(Path.Combine(nsClient.modAvvio.app.path, "db.mdb"), False)
        nsClient.modAvvio.fnInitializeApplicationConnect()
    End Sub

    ''' <summary>A copy of the server's folder, on this test project's own port; its path.</summary>
    Public Shared Function fnCartellaServer() As String
        Dim cartellaServer As String = Path.Combine(Path.GetTempPath(), "server" & porta.numero)
        Dim origine As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "005_ZENLEVIO", "src", "bin", "Debug", "net48"))
        For Each f In Directory.GetFiles(origine, "*", SearchOption.AllDirectories)
            Dim dest As String = Path.Combine(cartellaServer, f.Substring(origine.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(dest))
            File.Copy(f, dest, True)
        Next
        Directory.CreateDirectory(Path.Combine(cartellaServer, "_clientUpdate", "modelli"))
        Dim config As String = Path.Combine(cartellaServer, "_configServer.txt")
        File.WriteAllText(config, File.ReadAllText(config).Replace("8085", porta.numero.ToString))
        Return cartellaServer
    End Function

    ''' <summary>Waits until the server listens on this project's port; errore gives what stopped its start, if any.</summary>
    Public Shared Sub fnAttendiServer(Optional errore As Func(Of Exception) = Nothing)
        For i = 1 To 150
            If Not IsNothing(errore) AndAlso Not IsNothing(errore()) Then Throw New Exception("server", errore())
            Try
                Using c As New TcpClient("127.0.0.1", porta.numero)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(200)
            End Try
        Next
    End Sub

    ''' <summary>The client's files in this test assembly's folder (its program folder): db.mdb and Settings.mdb as text, and the config pointing at this project's server.</summary>
    Public Shared Sub fnFileClient()
        Dim cartella As String = AppDomain.CurrentDomain.BaseDirectory
        Dim src As String = Path.Combine(cartella, "..", "..", "..", "..", "..", "008_nsRifiutiP", "src")
        For Each f In {"db.mdb.sql", "Settings.mdb.sql"}
            If Not File.Exists(Path.Combine(cartella, f)) Then File.Copy(Path.Combine(src, f), Path.Combine(cartella, f))
        Next
        File.WriteAllText(Path.Combine(cartella, "_configClient.txt"), "nomeServer = 127.0.0.1" & vbCrLf & "portaServer = " & porta.numero & vbCrLf)
    End Sub

    ''' <summary>
    ''' frmAvvio's start steps, begun behind the launcher check (the config read as fnInitializeApplicationReadConfig
    ''' does after it), and the real login. Shown: the main window as the user sees it, with what its start timer does
    ''' after the login (the Prg menu for prg); the timer itself, whose steps ran here, does not run again.
    ''' </summary>
    Public Function fnAvvia(user As String, pwd As String, Optional mostra As Boolean = False) As nsRifiutiP.frmAvvio
        Dim f As New nsRifiutiP.frmAvvio
        fnPasso(f, "fnRegisterType")
        Dim app = ns._Modulo.ui.Resolve(Of nsClient.clsApp)()
        nsClient.modAvvio.app = app
        app.config.ndLoad(Path.Combine(app.path, "_configClient.txt"))
        app.mdb = New ns.nsDB.clsMdbDb(Path.Combine(app.path, "db.mdb"), False)
        GetType(nsRifiutiP.frmAvvio).Assembly.GetType("nsRifiutiP.modAvvio").GetField("app").SetValue(Nothing, app)
        fnPasso(f, "fnInitializeApplicationConnect")
        Assert.True(fnLogin(user, pwd, Sub() fnPasso(f, "fnLogin")))
        If mostra Then
            f.Show()
            DirectCast(fnMembro(f, "tmrAvvio"), Timer).Enabled = False
            If app.user.isPrg Then DirectCast(fnMembro(f, "mnuPrg"), MenuStrip).Visible = True
            Application.DoEvents()
        End If
        Return f
    End Function

    Private Shared Function fnPasso(f As Object, nome As String) As Object
        Return GetType(nsClient.frmModelloAvvio).GetMethod(nome, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, Nothing)
    End Function

    Private Shared Function fnMembro(f As Object, nome As String) As Object
        Return GetType(nsClient.frmModelloAvvio).GetProperty(nome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(f)
    End Function

    ''' <summary>
    ''' The client's login: the login form, filled and confirmed as a user does; a message box that
    ''' follows it (the program's expiry notice) is confirmed too.
    ''' </summary>
    Public Shared Function fnLogin(user As String, pwd As String, Optional login As Action = Nothing) As Boolean
        Dim fatto As Boolean = False
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If TypeOf f Is nsLogin.frmLogin AndAlso Not fatto Then
                                       fatto = True
                                       f.Controls.Find("cmbUtente", True)(0).Text = user
                                       f.Controls.Find("txtPassword", True)(0).Text = pwd
                                       DirectCast(f.Controls.Find("OK", True)(0), Button).PerformClick()
                                       Exit For
                                   ElseIf fatto AndAlso f.GetType.Name = "MessageBoxForm" Then
                                       f.Close()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            If IsNothing(login) Then Return nsClient.modAvvio.fnLogin(Nothing)
            login()
            ' the quit that the expiry notice asks for is taken off the queue, so that later dialogs open
            Application.DoEvents()
            Return nsClient.modAvvio.app.user.id > 0
        Finally
            t.Stop()
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited Then server.Kill()
    End Sub
End Class
