''' <summary>
''' Checks a user name and a password hash against a DataTable of users. The constructor makes the
''' table's "userName" column its primary key, so those values must be unique and non-null. This
''' also changes the table the caller passed in. fnLoginTest uses Rows.Find to get the row and
''' compares its "password" value with ns._byteArray.ndIsEqual. If no row is found or the comparison
''' fails, it returns an unauthorized result with userInfo left as Nothing.
''' </summary>
Public Class clsLoginTest
   Implements iLoginTest

   Private dtUser As System.Data.DataTable

   Public Sub New(ByVal dtUser As System.Data.DataTable)
      Me.dtUser = dtUser
      Me.dtUser.PrimaryKey = New System.Data.DataColumn() {Me.dtUser.Columns("userName")}
   End Sub

   Public Function fnLoginTest(ByVal par As clsLoginTestPar) As clsLoginTestRis Implements iLoginTest.fnLoginTest
      Dim ris As New clsLoginTestRis(False, Nothing)
      Dim dr As System.Data.DataRow
      dr = dtUser.Rows.Find(par.user)
      If Not IsNothing(dr) AndAlso ns._byteArray.ndIsEqual(par.pwdHash, dr("password")) Then
         ris.autorizzato = True
         ris.userInfo = New nsControls.clsUserInfo(dr("id"), par.user)
      End If
      Return ris
   End Function

End Class
