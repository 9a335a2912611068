''' <summary>
''' Edits one row of the _users table. If the table has no flgImpersonate column, the constructor
''' disposes that checkbox. On load, the password field gets a system lock and a "Modifica password"
''' toolbar button is added to remove it. While the lock is present, the field shows "*" and keeps
''' its stored value. Once the lock is removed, typed text is kept in pwd and saved as the SHA1 hash
''' of its UTF8 bytes.
''' </summary>
Public Class frmMUsers
    Inherits nsClient.frmModelloMod

    Private pwd As String = Nothing

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        If Not IsNothing(modAvvio.db) Then
            If Not CType(modAvvio.db.tab("_users"), ns.nsDB.clsSqlTab).lstCampi.ContainsKey("flgImpersonate") Then
                Me.flgImpersonate.Dispose()
            End If
        End If

    End Sub

    Protected Overrides Sub fnLoad()

        MyBase.fnLoad()

        ' blocco non annullabile
        Me.password.fnAggiungiBlocco(nsControls.enTipoBlocco.sistema, "premere il pulsante 'Modifica password' per modificare la password")

        ' btn
        Dim btt As ToolStripItem = Me.tlsMenu.Items.Add("Modifica password")

        ' btn click
        AddHandler btt.Click, AddressOf bttModificaPassword_Click

    End Sub

    ''' <summary>
    ''' Until text has been typed into the unlocked field, pwd is Nothing, so only "*" is shown and
    ''' the stored hash is never displayed.
    ''' </summary>
    Private Sub password_evBeforeFormat(ByVal sender As Object, ByVal e As nsControls.ndControlloSingolo.beforeFormatEventArgs) Handles password.evBeforeFormat
        If IsNothing(pwd) Then
            e.value = "*"
        Else
            e.value = pwd
        End If

    End Sub
    Private Sub password_evBeforeUnFormat(ByVal sender As Object, ByVal e As nsControls.ndControlloSingolo.beforeUnFormatEventArgs) Handles password.evBeforeUnFormat

        ' Any remaining lock, including the system one added in fnLoad, keeps the current data
        ' value, so saving without pressing the button leaves the password unchanged.
        If Me.password.ndStato.lstBlocchi.Count = 0 Then
            pwd = CStr(e.value)
            e.value = ns._byteArray.ndHashSHA1(ns._string.ndToByteArray(pwd, ns.ndEnum.enTextEncoding.UTF8))
        Else
            e.value = Me.password.ndDataValue
        End If

    End Sub

    Private Sub bttModificaPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Removing the system lock is what lets evBeforeUnFormat take the hashing branch; clearing
        ' the text makes the user type a new password.
        Me.password.fnRimuoviBlocco(nsControls.enTipoBlocco.sistema)
        Me.password.Text = ""
    End Sub

    Private Sub flgAmministratore_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles flgAmministratore.Load

    End Sub

    Private Sub NdCheckBox1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles flgImpersonate.Load

    End Sub
End Class
