Imports nsDB

''' <summary>
''' Server-side user info type, mapped to nsControls.clsUserInfo in fnRegisterType.
''' </summary>
<Serializable()> Public Class clsUserInfo
    Inherits nsControls.clsUserInfo
End Class
