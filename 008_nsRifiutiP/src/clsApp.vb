''' <summary>
''' Shadows the base application's user and doc properties with this project's clsUserInfo and
''' clsDocGest types, keeping the values in the base members, and adds a public ndDdt flag.
''' </summary>
Public Class clsApp
    Inherits nsClient.clsApp

    Public ndDdt As Boolean
    Public Shadows Property user() As clsUserInfo
        Get
            user = MyBase.user
        End Get
        Set(ByVal Value As clsUserInfo)
            MyBase.user = Value
        End Set
    End Property
    Public Shadows Property doc() As clsDocGest
        Get
            Return MyBase.doc
        End Get
        Set(ByVal value As clsDocGest)
            MyBase.doc = value
        End Set
    End Property

End Class
