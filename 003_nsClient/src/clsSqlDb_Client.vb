''' <summary>
''' The client's direct connection to the database. Ids come from the server; the instance is
''' registered in the container, where clsDati and the settings resolve it.
''' </summary>
Public Class clsSqlDb_Client
    Inherits nsServer.clsSqlDb_Tecnologia

    Public Sub New(ByVal istanza As String, ByVal database As String, ByVal user As String, ByVal pwd As String, ByVal minPoolSize As Integer, ByVal maxPoolSize As Integer, ByVal mars As Boolean)
        MyBase.New(istanza, database, user, pwd, minPoolSize, maxPoolSize, mars)
        _Modulo.ui.RegisterInstance(Of ns.nsDB.clsSqlDb)(Me)
        _Modulo.ui.RegisterInstance(Of nsServer.clsSqlDb_Tecnologia)(Me)
        _Modulo.ui.RegisterInstance(Of ns.nsDB.iDatiGest)(Me)
        _Modulo.ui.RegisterInstance(Of clsSqlDb_Client)(Me)
    End Sub

    Public Overrides Function fnNewId(ByVal nomeTabella As String) As Long
        Return modAvvio.RO.fnNewId()
    End Function
End Class
