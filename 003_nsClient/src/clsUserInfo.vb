''' <summary>
''' The logged user of the client: its ticket on the server, the users it may log in as, and its
''' _users row.
''' </summary>
Public Class clsUserInfo
    Inherits nsControls.clsUserInfo

    Public ticket As nsServer.clsTicket
    Public lstLogin As List(Of String)
    Private _dr As DataRow

    Public Sub fnInitialize(ByVal id As Long, ByVal userName As String, ByVal ticket As nsServer.clsTicket, ByVal lstLogin As List(Of String))
        Me.id = id
        Me.userName = userName
        Me.ticket = ticket
        Me.lstLogin = lstLogin
    End Sub

    ''' <summary>
    ''' The _users row of the user, read again when the user has changed.
    ''' </summary>
    Public Property dr As DataRow
        Get
            If IsNothing(_dr) OrElse CLng(_dr("id")) <> id Then ndCaricaDr()
            Return _dr
        End Get
        Set(ByVal value As DataRow)
            _dr = value
        End Set
    End Property

    Public Overridable Sub ndCaricaDr()
        _dr = modAvvio.db.fnExeDR("select * from _users where id=" & id)
    End Sub

    ''' <summary>
    ''' The programmer's user prg, who sees the Prg menu and the layout tools.
    ''' </summary>
    Public ReadOnly Property isPrg As Boolean
        Get
            Return String.Equals(userName, "prg", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Public ReadOnly Property isAdmin As Boolean
        Get
            Return CBool(_object.nvl(dr("flgAmministratore"), False))
        End Get
    End Property
End Class
