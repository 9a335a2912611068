Imports ns._byteArray

''' <summary>
''' Login dialog: after the form closes, the caller reads ris, which stays Nothing if OK was never
''' pressed.
''' </summary>
Public Class frmLogin

   Private loginTest As iLoginTest
   Private _lstPar As Dictionary(Of String, Object)
   Public ris As clsLoginTestRis

   Public Sub New(ByVal loginTest As iLoginTest, ByVal lstUtenti As List(Of String), ByVal lstPar As Dictionary(Of String, Object))
      ' Chiamata richiesta da Progettazione Windows Form.
      InitializeComponent()

      Dim dt As New System.Data.DataTable
      dt.Columns.Add("user", GetType(String))
      ' Skips the name "prg" in any letter case, so it never appears in the combo box.
      For Each u As String In lstUtenti
         If u.ToLower <> "prg" Then
            dt.Rows.Add(u)
         End If
      Next
      cmbUtente.DataSource = dt

      Me.loginTest = loginTest
      _lstPar = lstPar
      ' lstPar must not be Nothing, because ContainsKey is called on it both here and on the first
      ' timer tick.
      If _lstPar.ContainsKey("defaultUser") Then
         cmbUtente.Text = _lstPar("defaultUser")
      End If
   End Sub
   Public Sub New(ByVal loginTest As iLoginTest, ByVal dtUtenti As System.Data.DataTable, ByVal lstPar As Dictionary(Of String, Object))
      ' Chiamata richiesta da Progettazione Windows Form.
      InitializeComponent()

      ' Binds the caller's table as it is, with no filtering of names.
      cmbUtente.DataSource = dtUtenti
      Me.loginTest = loginTest
      _lstPar = lstPar
      If _lstPar.ContainsKey("defaultUser") Then
         cmbUtente.Text = _lstPar("defaultUser")
      End If
   End Sub

   Private Function confronta(ByVal b1() As Byte, ByVal b2() As Byte) As Boolean
      ' Arrays of different lengths fail here before the loop; for example, {1,2} against {1,2,3}
      ' returns False.
      If b1.Length <> b2.Length Then Return False
      For t As Integer = 0 To b1.Length - 1
         If b1(t) <> b2(t) Then Return False
      Next
      Return True
   End Function

   Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
      ' Both the SHA-1 hash of the UTF-8 password bytes and the plain text are passed on, so the
      ' iLoginTest implementation can use either one.
      Dim b() As Byte = ndHashSHA1(ns._string.ndToByteArray(Me.txtPassword.Text, ns.ndEnum.enTextEncoding.UTF8))
      ris = loginTest.fnLoginTest(New clsLoginTestPar(Me.cmbUtente.Text, b, Me.txtPassword.Text, _lstPar))
      ' After a failed attempt the form stays open for another try, and ris holds the failed
      ' result until the next one.
      If ris.autorizzato Then
         Me.Close()
      Else
         MsgBox("Utente o Password errati", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
      End If
   End Sub

   Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
      Me.Close()
   End Sub

   Private Sub frmLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' Load runs before the form is shown, so focus is set on the first timer tick instead.
      TimerLoad.Enabled = True
   End Sub

   Private Sub TimerLoad_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerLoad.Tick
      ' Turning the timer off first makes this body run only once.
      TimerLoad.Enabled = False
      If _lstPar.ContainsKey("defaultUser") Then
         txtPassword.Focus()
      End If
   End Sub
End Class
