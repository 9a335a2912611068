''' <summary>
''' Serializable set of login inputs for iLoginTest.fnLoginTest: the user name, a hash of the
''' password, the plain password text and the caller's extra parameters.
''' </summary>
<Serializable()> _
Public Class clsLoginTestPar

   Public user As String
   Public pwdHash() As Byte
   Public pwd As String
   Public lstPar As Dictionary(Of String, Object)

   Public Sub New(ByVal user As String, ByVal pwdHash() As Byte, ByVal pwd As String, ByVal lstPar As Dictionary(Of String, Object))
      Me.user = user
      Me.pwdHash = pwdHash
      Me.pwd = pwd
      Me.lstPar = lstPar
   End Sub

End Class
