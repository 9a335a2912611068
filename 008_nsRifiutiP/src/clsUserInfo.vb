' Loads the current user's row from _users by id into the base row.
Imports nsClient

Public Class clsUserInfo
    Inherits nsClient.clsUserInfo

    Public Overrides Sub ndCaricaDr()

        Dim dr As DataRow
        dr = db.fnExeDR("select * from _users where id=" & id)
        MyBase.dr = dr

    End Sub

End Class
