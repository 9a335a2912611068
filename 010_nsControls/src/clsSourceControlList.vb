Imports ns.nsDB

''' <summary>
''' Elenco di valori (id + colonne) usato dai controlli in modalità lista (setList) e dalle ricerche;
''' caricato alla prima lettura di ndDt e tenuto in memoria finché fnClear non lo scarta.
''' </summary>
Public MustInherit Class clsSourceControlList

    Protected sql As String
    Protected orderBy As String
    Private _dt As DataTable

    Protected Sub New(ByVal sql As String, ByVal orderBy As String)
        Me.sql = sql
        Me.orderBy = orderBy
    End Sub

    ''' <summary>Legge i dati dal database.</summary>
    Protected MustOverride Function fnCarica() As DataTable

    Protected ReadOnly Property sqlOrdinata As String
        Get
            If String.IsNullOrEmpty(orderBy) Then Return sql
            Return sql & " order by " & orderBy
        End Get
    End Property

    Public ReadOnly Property ndDt As DataTable
        Get
            If _dt Is Nothing Then _dt = fnCarica()
            Return _dt
        End Get
    End Property

    ''' <summary>Scarta la cache: la prossima lettura ricarica dal database.</summary>
    Public Sub fnClear()
        _dt = Nothing
    End Sub

    ''' <summary>Righe in cui la colonna col vale value (es. fnFind("id", "12")).</summary>
    Public Function fnFind(ByVal col As String, ByVal value As String, Optional ByVal sort As String = Nothing) As DataRow()
        Dim dt As DataTable = ndDt
        Dim v As Object = Nothing
        If Not fnConverti(value, dt.Columns(col).DataType, v) OrElse IsDBNull(v) Then Return New DataRow() {}
        Return dt.Select("[" & col & "]=" & fnLiteral(v), If(sort, ""))
    End Function

End Class

''' <summary>Elenco letto dal database SQL del server.</summary>
Public Class clsSourceControlListSql
    Inherits clsSourceControlList

    Private db As clsSqlDb

    Public Sub New(ByVal db As clsSqlDb, ByVal sql As String, ByVal orderBy As String)
        MyBase.New(sql, orderBy)
        Me.db = db
    End Sub

    Protected Overrides Function fnCarica() As DataTable
        Return db.fnExeDT(sqlOrdinata)
    End Function
End Class

''' <summary>Elenco letto dal database locale (mdb) del client; un controllo (setList) ne salva il valore mostrato, non l'id.</summary>
Public Class clsSourceControlListMdb_OnlyValue
    Inherits clsSourceControlList

    Private mdb As clsMdbDb

    Public Sub New(ByVal mdb As clsMdbDb, ByVal sql As String, ByVal orderBy As String)
        MyBase.New(sql, orderBy)
        Me.mdb = mdb
    End Sub

    Protected Overrides Function fnCarica() As DataTable
        Return mdb.fnExeDT(sqlOrdinata)
    End Function
End Class
