Imports System.Data.SqlClient
Imports ns.nsDB

''' <summary>
''' Base delle sorgenti dati delle griglie lista: filtri (uno per chiave, in and), ordinamento e
''' la tabella caricata.
''' </summary>
Public MustInherit Class clsDataSourceBase
    Implements iDataSource, iDataSync

    Protected lstFilter As New Dictionary(Of Object, ns.iFilter)
    Protected orderBy As String = ""
    Protected _dt As DataTable

    Public Event evDataChanged(ByVal sender As Object, ByVal e As EventArgs) Implements iDataSource.evDataChanged

    ''' <summary>Filtro della chiave key; Nothing toglie il filtro.</summary>
    Public Sub setFilter(ByVal key As Object, ByVal filter As ns.iFilter) Implements iDataSource.setFilter
        If filter Is Nothing Then
            lstFilter.Remove(key)
        Else
            lstFilter(key) = filter
        End If
    End Sub

    ''' <summary>Ordinamento come in una order by, es. "ragioneSociale" o "protocollo desc".</summary>
    Public Sub setOrderBy(ByVal orderBy As String) Implements iDataSource.setOrderBy
        Me.orderBy = If(orderBy, "")
    End Sub

    Public ReadOnly Property ndDt As DataTable Implements iDataSource.ndDt
        Get
            Return _dt
        End Get
    End Property

    ''' <summary>Tutti i filtri in and (Nothing se non ce ne sono).</summary>
    Protected Function fnFiltro() As ns.iFilter
        If lstFilter.Count = 0 Then Return Nothing
        Return New ns.clsFilterAnd(lstFilter.Values.ToArray)
    End Function

    Public MustOverride Sub fnRefresh() Implements iDataSource.fnRefresh
    Public MustOverride Sub fnDataSync(ByVal type As enDataSyncType, ByVal id As Long) Implements iDataSync.fnDataSync

    Protected Sub onDataChanged()
        RaiseEvent evDataChanged(Me, EventArgs.Empty)
    End Sub

End Class

''' <summary>
''' Sorgente dati da una select sul database SQL: la select data è racchiusa in
''' "select top N * from (sql) x where filtri order by ...". top = -1: nessun limite.
''' </summary>
Public Class clsDataSourceSQL
    Inherits clsDataSourceBase

    Private db As clsSqlDb
    Private sql As String
    Private top As Integer

    Public Sub New(ByVal db As clsSqlDb, ByVal sql As String, ByVal top As Integer)
        Me.db = db
        Me.sql = sql
        Me.top = top
    End Sub

    ''' <summary>Comando con i filtri attuali più una condizione in più (es. "id=@id").</summary>
    Private Function fnCmd(ByVal condizione As String, ByVal blnTop As Boolean) As SqlCommand
        Dim cmd As New SqlCommand
        Dim where As New List(Of String)
        Dim flt As ns.iFilter = fnFiltro()
        If flt IsNot Nothing Then
            Dim nPar As Integer = 0
            Dim f As ns.iFilter.clsSqlFilter = flt.ndToSQL(nPar)
            If f.ndStrSql <> "" Then where.Add(f.ndStrSql)
            cmd.Parameters.AddRange(f.ndParameters.ToArray)
        End If
        If condizione <> "" Then where.Add(condizione)
        Dim s As String = "select " & If(blnTop AndAlso top > 0, "top " & top & " ", "") & "* from (" & sql & ") x"
        If where.Count > 0 Then s &= " where " & String.Join(" and ", where)
        If blnTop AndAlso orderBy <> "" Then s &= " order by " & orderBy
        cmd.CommandText = s
        Return cmd
    End Function

    Public Overrides Sub fnRefresh()
        _dt = db.fnExeDT(fnCmd("", True))
        onDataChanged()
    End Sub

    ''' <summary>Ricarica, aggiunge o toglie la sola riga id (se ha una colonna id).</summary>
    Public Overrides Sub fnDataSync(ByVal type As enDataSyncType, ByVal id As Long)
        If _dt Is Nothing OrElse Not _dt.Columns.Contains("id") Then fnRefresh() : Return
        Dim vecchie As DataRow() = _dt.Select("id=" & id)
        Dim nuova As DataRow = Nothing
        If type <> enDataSyncType.deleted Then
            Dim cmd As SqlCommand = fnCmd("id=@idSync", False)
            cmd.Parameters.AddWithValue("@idSync", id)
            Dim dt As DataTable = db.fnExeDT(cmd)
            If dt.Rows.Count > 0 Then nuova = dt.Rows(0)
        End If
        Dim pos As Integer = _dt.Rows.Count
        For Each dr As DataRow In vecchie
            pos = _dt.Rows.IndexOf(dr)
            _dt.Rows.Remove(dr)
        Next
        If nuova IsNot Nothing Then
            Dim dr As DataRow = _dt.NewRow
            For Each col As DataColumn In _dt.Columns
                If nuova.Table.Columns.Contains(col.ColumnName) Then dr(col) = nuova(col.ColumnName)
            Next
            _dt.Rows.InsertAt(dr, Math.Min(pos, _dt.Rows.Count))
        End If
        _dt.AcceptChanges()
        onDataChanged()
    End Sub
End Class

''' <summary>Sorgente dati da una DataTable già in memoria (es. l.cer.ndDt): filtri e ordinamento con una DataView.</summary>
Public Class clsDataSourceDT
    Inherits clsDataSourceBase

    Private dtOrigine As DataTable

    Public Sub fnAssocia(ByVal dt As DataTable)
        dtOrigine = dt
    End Sub

    Public Overrides Sub fnRefresh()
        Dim flt As ns.iFilter = fnFiltro()
        Dim dv As New DataView(dtOrigine)
        If flt IsNot Nothing Then dv.RowFilter = flt.ndToDT
        dv.Sort = orderBy
        _dt = dv.ToTable
        onDataChanged()
    End Sub

    Public Overrides Sub fnDataSync(ByVal type As enDataSyncType, ByVal id As Long)
        fnRefresh()
    End Sub
End Class
