Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Runtime.Remoting
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary

Imports System.Security.Cryptography

Imports System.Data
Imports System.Data.SqlClient

Imports ns

Imports nsLogin

Imports nsControls

''' <summary>
''' Publishing this object through remoting makes its login list the one remote clients are checked
''' against.
''' </summary>
Public Class clsRemObject
Inherits clsRemObjectB

    Public Sub New(ByVal db As clsSqlDb_Server)
        Me.myDb = db
        ' Replaces the module-wide ticket manager, so every ticket issued earlier is unknown to
        ' fnIsValid, and inizioOperazioneClient rejects it.
        modAvvio._TicketGest = New clsTicketGest()
        fnAggiornaListaUtenti()
    End Sub

    Public Sub fnAggiornaListaUtenti()
        Dim dt As DataTable
        Dim strWhr As String = ""
        ' ndStrWhereLoginUsers is appended verbatim as the SQL where clause; when it is empty,
        ' every row of _users is loaded.
        If ndStrWhereLoginUsers <> "" Then strWhr = " where " & ndStrWhereLoginUsers

        dt = modAvvio.db.fnExeDT("select id, userName, password from _users" & strWhr)
        ' The previous clsLoginTest is discarded and rebuilt from the freshly read table.
        Me.myLoginTest = New clsLoginTest(dt)
    End Sub

    ''' <summary>
    ''' Runs the same query inside the caller's transaction, so user rows written but not yet
    ''' committed in that transaction are included.
    ''' </summary>
    Public Sub fnAggiornaListaUtenti(ByVal t As SqlTransaction)
        Dim dt As DataTable
        Dim strWhr As String = ""
        If ndStrWhereLoginUsers <> "" Then strWhr = " where " & ndStrWhereLoginUsers

        dt = modAvvio.db.fnExeDT("select id, userName, password from _users" & strWhr, t)
        Me.myLoginTest = New clsLoginTest(dt)
    End Sub

End Class


<Serializable()> _
Public Class clsTicket

    Public nTicket As Integer
    Public oraTicket As DateTime

    Public Sub New(nTicket As Integer, oraTicket As DateTime)
        Me.nTicket = nTicket
        Me.oraTicket = oraTicket
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Both fields must match: ticket 3 issued at 10:00 is not equal to ticket 3 issued at
        ' 10:05.
        Return Me.nTicket = DirectCast(obj, clsTicket).nTicket AndAlso Me.oraTicket = DirectCast(obj, clsTicket).oraTicket
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Hashing only nTicket stays consistent with Equals, because equal tickets always share
        ' the same number.
        Return Me.nTicket.GetHashCode()
    End Function

End Class

<Serializable()> _
Public Class clsInfoDb
    Public istanza As String
    Public database As String
    Public user As String
    Public pwdCrypt() As Byte

    Public Sub New(istanza As String, database As String, user As String, pwdCrypt() As Byte)
        Me.istanza = istanza
        Me.database = database
        Me.user = user
        Me.pwdCrypt = pwdCrypt
    End Sub
End Class


''' <summary>
''' Issues tickets and remembers them for validation; each new instance starts with an empty list
''' and a counter at zero.
''' </summary>
Friend Class clsTicketGest

    Private myLastId As Int32

    Private myLstTicket As New Dictionary(Of Int32, clsTicket)

    Public Function fnNewTicket() As clsTicket
        ' The first ticket gets number 1, the next 2, and so on; numbering restarts whenever a new
        ' manager replaces this one.
        myLastId = myLastId + 1

        Dim ticket As New clsTicket(myLastId, Now)

        myLstTicket.Add(myLastId, ticket)

        Return ticket
    End Function

    Public Function fnIsValid(ByVal ticket As clsTicket) As Boolean
        If Not myLstTicket.ContainsKey(ticket.nTicket) Then Return False

        ' The stored time must also match. After a restart, a new ticket 1 issued at 10:05 makes
        ' an old ticket 1 from 10:00 invalid.
        Return myLstTicket.Item(ticket.nTicket).oraTicket = ticket.oraTicket
    End Function

End Class
