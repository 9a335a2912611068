' Startup form that sets up the application. Each override first calls its base. Registration maps
' the nsControls and nsC user-info and document-management types, and the nsC app type, to local
' classes. After the config step the shared nsC.app object is stored in app. Login then sets which
' buttons and menus are shown, connects to the remote FP object and checks the expiry date. The
' menu handlers open list, edit and dialog forms, mostly through app.frm.
Imports nsC = nsClient

Partial Public Class frmAvvio

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
    End Sub

    Protected Overrides Sub fnRegisterType()
        MyBase.fnRegisterType()

        ' Each registration gets its own container-controlled lifetime manager, so the container
        ' keeps one instance per mapping for its whole lifetime.
        ui.RegisterType(Of nsControls.clsUserInfo, clsUserInfo)(New Unity.Lifetime.ContainerControlledLifetimeManager)
        ui.RegisterType(Of nsC.clsUserInfo, clsUserInfo)(New Unity.Lifetime.ContainerControlledLifetimeManager)

        'gestione documenale
        ui.RegisterType(Of nsControls.clsDocGest, clsDocGest)(New Unity.Lifetime.ContainerControlledLifetimeManager)
        ui.RegisterType(Of nsC.clsDocGest, clsDocGest)(New Unity.Lifetime.ContainerControlledLifetimeManager)
        ui.RegisterType(Of nsC.clsApp, clsApp)(New Unity.Lifetime.ContainerControlledLifetimeManager)

    End Sub

    Protected Overrides Sub fnInitializeApplicationReadConfig()
        MyBase.fnInitializeApplicationReadConfig()

        ' This is assigned only after the base config step, so later steps use the shared nsC.app
        ' instance.
        app = nsC.app
    End Sub

    Protected Overrides Sub fnInitializeApplicationConnect()
        MyBase.fnInitializeApplicationConnect()

    End Sub

    Protected Overrides Function fnLogin() As Boolean
        ' The DDT flag is set before the base login runs. Any value other than "1" hides the DDT
        ' button.
        If RO.getConfig("ddt") = "1" Then
            app.ndDdt = True
        Else
            app.ndDdt = False
        End If
        btnDdt.Visible = app.ndDdt

        ' If the base login fails, the application is asked to exit and the function returns its
        ' default False.
        If Not MyBase.fnLogin Then
            Application.Exit()
            Exit Function
        End If

        If app.user.isAdmin Then
            mnuAmministrazione.Visible = True
        Else
            mnuAmministrazione.Visible = False
        End If

        ' Server name and port are read from the app config. The remoting proxy is created without
        ' contacting the server, so connection errors only show up when it is first used.
        ROFP = Runtime.Remoting.RemotingServices.Connect(GetType(ZENLEVIO.clsFP), "tcp://" & app.config.item("nomeServer") & ":" & app.config.item("portaServer") & "/remObjectFP")

        Dim Deadline As New Date(2015, 9, 30)

        ' Past the deadline a message is shown and exit is requested. In the 30 days before it,
        ' only a warning with the formatted date appears.
        If Now.Date > Deadline Then
            MsgBox("Attenzione: il programma è scaduto. Contattare il fornitore.", MsgBoxStyle.Exclamation, "Attenzione")
            Application.Exit()
        ElseIf Now.Date > Deadline.AddDays(-30) Then
            MsgBox("Attenzione: il programma scadrà il " & Deadline.ToString("dd MMMM yyyy") & ". Contattare il fornitore.", MsgBoxStyle.Exclamation, "Attenzione")
        End If
        Return True
    End Function

#Region " Main Menu "

    Private Sub btnUsers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUsers.Click
        app.frm.fnApriFormVista(Me, GetType(frmVUsers), Nothing, Me, False)
    End Sub

    Private Sub btnAziende_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAziende.Click
        app.frm.fnApriFormVista(Me, GetType(frmVAziende), Nothing, Me, False)
    End Sub

    Private Sub btnCaricoScarico_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCaricoScarico.Click
        app.frm.fnApriFormVista(Me, GetType(frmVCaricoScarico), Nothing, Me, False)
    End Sub

    Private Sub btnDatiAzienda_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDatiAzienda.Click
        Dim id As Long

        ' The defaultValue table is read as a single row, and its id opens that record in the edit
        ' form.
        id = db.fnExeScalar("Select id from defaultValue")

        app.frm.fnApriFormMod_Modifica("defaultValue", id, GetType(frmMDefaultValue), False, Nothing, Me, True, Nothing)
    End Sub

    Private Sub btnAnnullaStampaRegistro_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnnullaStampaRegistro.Click
        Dim newform As New frmAnnullaStampaRegCS()
        newform.ShowDialog()
        ' The register is refreshed after the modal dialog closes, so any changes made there
        ' appear on this form.
        aggiornaRegistroCS(Me)
    End Sub

    Private Sub btnInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo.Click
        Dim frm As New nsClient.frmAbout("Esempio Servizi Srl")
        frm.ShowDialog()
    End Sub

    Private Sub btnMUD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMUD.Click
        Call ndCreaMUD()
    End Sub

    Private Sub btnDdt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDdt.Click
        app.frm.fnApriFormVista(Me, GetType(frmVDdt), Nothing, Me, False)
    End Sub

#End Region

End Class
