Imports ns.nsDB

Namespace nsDB
Public Interface iDatiGest
    Function fnNewRowEx(ByVal nomeTabella As String, ByVal blnFiglio As Boolean) As DataRow
    Function fnNewId(ByVal nomeTabella As String) As Long
    Function getColInfo(ByVal nomeTabella As String, ByVal colName As String) As clsColInfo
    Function getColumnsInfo(ByVal nomeTabella As String) As Dictionary(Of String, clsColInfo)
    ''' <summary>
    ''' For each table that points at tableName, its columns that do (id_tableName, id_tableName__x).
    ''' </summary>
    Function lstTableFieldLinked(ByVal tableName As String) As Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' The rows of other tables that still point at the rows of dati (only the deleted ones if soloDeleted).
    ''' </summary>
    Function fnCheckFK(ByVal dati As clsDati, ByVal t As SqlClient.SqlTransaction, ByVal soloDeleted As Boolean) As Dictionary(Of String, List(Of DataTable))

    ''' <summary>
    ''' Per-column metadata; typeCategory is filled from the column's .NET type in clsDatiGestDT.
    ''' </summary>
    Class clsColInfo
        Public typeCategory As enTypeCategory
    End Class
End Interface
End Namespace
