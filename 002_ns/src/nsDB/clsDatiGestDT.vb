' Makes a single DataTable usable through iDatiGest. Every table name argument resolves to that
' same table. Rows and column info come from the table's own schema. The queries for linked tables
' and foreign keys return empty results. New ids must be supplied by a handler of evGetNewId.
Imports ns.nsDB
Namespace nsDB
Public Class clsDatiGestDT
    Implements iDatiGest

    ''' <summary>
    ''' A handler assigns newId through ByRef; for example, setting it to 42 makes fnNewId return
    ''' 42.
    ''' </summary>
    Public Event evGetNewId(ByRef newId As Long)
    Private _dt As DataTable

    Public Sub New(ByVal dt As DataTable)
        _dt = dt
    End Sub

    Public Function fnNewId(ByVal nomeTabella As String) As Long Implements iDatiGest.fnNewId
        Dim newId As Long = 0

        RaiseEvent evGetNewId(newId)

        ' If newId is still zero, no handler supplied an id, so the call fails instead of
        ' returning 0.
        If newId = 0 Then Throw New Exception("E' necessario intercettare l'evento evGetNewId e fornire un nuovo id")

        Return newId
    End Function

    Public Function fnNewRowEx(ByVal nomeTabella As String, ByVal blnFiglio As Boolean) As DataRow Implements iDatiGest.fnNewRowEx
        ' The row has the table's schema but is not added to it. blnFiglio makes no difference.
        Return _dt.NewRow
    End Function

    Public Function getColInfo(ByVal nomeTabella As String, ByVal colName As String) As iDatiGest.clsColInfo Implements iDatiGest.getColInfo
        Dim colInfo As New iDatiGest.clsColInfo

        ' Only typeCategory is filled, derived from the column's .NET type.
        colInfo.typeCategory = _Modulo.ndTypeGest.getCategoryFromType(_dt.Columns(colName).DataType)

        Return colInfo
    End Function

    ''' <summary>
    ''' A single DataTable has no other table pointing at it.
    ''' </summary>
    Public Function lstTableFieldLinked(ByVal tableName As String) As Dictionary(Of String, List(Of String)) Implements iDatiGest.lstTableFieldLinked
        Return New Dictionary(Of String, List(Of String))
    End Function

    Public Function fnCheckFK(ByVal dati As clsDati, ByVal t As SqlClient.SqlTransaction, ByVal soloDeleted As Boolean) As Dictionary(Of String, List(Of DataTable)) Implements iDatiGest.fnCheckFK
        ' An empty result means that no rows elsewhere point at dati.
        Return New Dictionary(Of String, List(Of DataTable))
    End Function

    Public Function getColumnsInfo(ByVal nomeTabella As String) As System.Collections.Generic.Dictionary(Of String, iDatiGest.clsColInfo) Implements iDatiGest.getColumnsInfo
        Dim ris As New Dictionary(Of String, iDatiGest.clsColInfo)(New ndGen.clsCaseInsensitiveEqualityComparer)

        For Each col As DataColumn In _dt.Columns
            ' Keys are the table's column names, each built through getColInfo.
            ris.Add(col.ColumnName, getColInfo(nomeTabella, col.ColumnName))
        Next

        Return ris
    End Function
End Class
End Namespace
