Imports ns
Imports nsCheckDB

Public Class frmModelloAvvio

	''' <summary>
	''' Runs only at run time: it clears the shared design-mode flag and starts the timer, so the
	''' startup work happens in the timer's Tick handler rather than inside Load. The loop runs in
	''' both modes and gives the MDI client area, which paints itself, the form's own background
	''' colour and image.
	''' </summary>
	Private Sub frmAvvio_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not Me.DesignMode Then
			_Modulo.ndDesignMode = False
			Me.tmrAvvio.Enabled = True
		End If
		For Each ctrl As Control In Me.Controls
			If TypeOf ctrl Is MdiClient Then
				ctrl.BackColor = Me.BackColor
				ctrl.BackgroundImage = Me.BackgroundImage
			End If
		Next
	End Sub

	''' <summary>
	''' The timer is turned off first so the startup sequence runs once. The order matters: type
	''' registration must come before the config read, which resolves clsApp from the container; the
	''' connect step needs that config; login needs the ticket and remote object set up by the
	''' connect step.
	''' </summary>
	Private Sub tmrAvvio_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrAvvio.Tick
		tmrAvvio.Enabled = False
		fnRegisterType()
		fnInitializeApplicationReadConfig()
		fnInitializeApplicationConnect()

		' -- verifica che utente sia autorizzato tramite form di login
		If Not fnLogin() Then
			' Application.Exit does not stop this handler, so Return is needed to skip the menu
			' step below.
			Application.Exit()
			Return
		End If

		' -- se prg lo mostro
		If Not IsNothing(app.user) AndAlso app.user.isPrg Then
			mnuPrg.Visible = True
		End If
	End Sub

	''' <summary>
	''' These overridable wrappers let a derived startup form replace any single step of the Tick
	''' sequence.
	''' </summary>
	Protected Overridable Sub fnRegisterType()
		nsClient.fnRegisterType()
	End Sub

	Protected Overridable Function fnLogin() As Boolean
		Return nsClient.fnLogin(Me)
	End Function

	Protected Overridable Sub fnInitializeApplicationReadConfig()
		nsClient.fnInitializeApplicationReadConfig()
	End Sub

	Protected Overridable Sub fnInitializeApplicationConnect()
		nsClient.fnInitializeApplicationConnect()
	End Sub

	''' <summary>
	''' Windows of type frmModelloVista get False here; every other form gets True.
	''' </summary>
	Protected Friend Overridable Function ndAddWindowInMenuBar(ByVal frm As Form) As Boolean
		If (TypeOf frm Is frmModelloVista) Then
			Return False
		End If
		Return True
	End Function

	Private Sub mnuListe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListe.Click
		app.frm.fnApriFormVista(Me, GetType(frmVList), Nothing, Me, False)
	End Sub

	Private Sub mnuNascondi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNascondi.Click
		mnuPrg.Visible = False
	End Sub

	Private Sub mnuUtenti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUtenti.Click
		app.frm.fnApriFormVista(Me, GetType(frmVUsers), Nothing, Me, False)
	End Sub

	Private Sub btnCheckDbName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckDbName.Click
		Dim checkDB As New clsCheckDB(db)
		Dim ris As clsCheckDB.clsAvvisi
		Dim risStr As String
		ris = checkDB.fnCheckName()
		risStr = ris.ToString()
		' The message box shows at most the first 10000 characters. The full text is then copied
		' to the clipboard, and any clipboard error is ignored.
		MsgBox(risStr.Substring(0, Math.Min(risStr.Length, 10000)), MsgBoxStyle.OkOnly, "Risultato")

		Try
			Clipboard.SetText(risStr)
		Catch ex As Exception

		End Try

	End Sub

	Private Sub btnCheckDbValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckDbValue.Click
		Dim checkDB As New clsCheckDB(db)
		Dim ris As clsCheckDB.clsAvvisi
		Dim risStr As String

		ris = checkDB.fnCheckValue()
		risStr = ris.ToString()
		' Only the exact text "OK" counts as a clean result; any other text is shown as the
		' details of the error box.
		If risStr = "OK" Then
			Dim msg As New frmMessageBox("Tutto OK", enMsgType.informazione, enMsgButton.Ok)
			msg.ShowDialog()
		Else
			Dim msg As New frmMessageBox("Ci sono degli errori; vedi dettagli", risStr, enMsgType.errore, enMsgButton.Ok)
			msg.ShowDialog()
		End If

	End Sub

	Private Sub mnuSincronizzaCartellaModelli_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSincronizzaCartellaModelli.Click
		app.doc.ndSyncModelliFolder()
	End Sub
End Class
