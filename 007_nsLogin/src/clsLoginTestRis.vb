Imports nsControls

''' <summary>
''' Serializable result of a login check; clsLoginTest sets userInfo only when it also sets
''' autorizzato to True.
''' </summary>
<Serializable()> _
Public Class clsLoginTestRis

   Public autorizzato As Boolean
   Public userInfo As clsUserInfo

   Public Sub New(ByVal autorizzato As Boolean, ByVal userInfo As clsUserInfo)
      Me.autorizzato = autorizzato
      Me.userInfo = userInfo
   End Sub

End Class
