''' <summary>
''' Utente collegato: id e userName della tabella _users. Viaggia dal server al client via remoting
''' (dentro nsLogin.clsLoginTestRis), quindi è Serializable; il server e il client la estendono.
''' </summary>
<Serializable()> Public Class clsUserInfo

    Public id As Long
    Public userName As String

    ''' <summary>Costruttore usato da Unity e dalle classi derivate.</summary>
    <Unity.InjectionConstructor()>
    Public Sub New()
    End Sub

    Public Sub New(ByVal id As Long, ByVal userName As String)
        Me.id = id
        Me.userName = userName
    End Sub

End Class
