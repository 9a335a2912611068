Imports System.Data.SqlClient

''' <summary>
''' Refreshes the stored definitions (views, procedures, functions) of the database after its tables change.
''' </summary>
Public Module _SqlConnection
    ''' <summary>
    ''' Flags, so kinds combine: All is 1 Or 2 Or 4 = 7.
    ''' </summary>
    <Flags>
    Public Enum enSqlObjType
        View = 1
        StoredProcedure = 2
        [Function] = 4
        All = View Or StoredProcedure Or [Function]
    End Enum

    Public Sub ndRefreshDefinition(cn As SqlConnection, objType As enSqlObjType)
        ' Reads the user objects only: views, procedures, and scalar, inline and table functions;
        ' cn has to be open already.
        Dim dt As DataTable = _DbConnection.ndExeDT(cn, "select name, type from sys.objects where is_ms_shipped = 0 and type in ('V', 'P', 'FN', 'IF', 'TF')")
        For Each dr As DataRow In dt.Rows
            ' Type is a fixed-width column, so "V " is trimmed before comparing.
            Dim isView As Boolean = CStr(dr("type")).Trim = "V"
            Dim isProc As Boolean = CStr(dr("type")).Trim = "P"
            ' For example objType = View Or Function (5): a 'P' row is skipped because 5 And 2 =
            ' 0, while FN, IF and TF rows pass the function check.
            If isView AndAlso (objType And enSqlObjType.View) = 0 Then Continue For
            If isProc AndAlso (objType And enSqlObjType.StoredProcedure) = 0 Then Continue For
            If Not isView AndAlso Not isProc AndAlso (objType And enSqlObjType.Function) = 0 Then Continue For
            ' Views use sp_refreshview and everything else sp_refreshsqlmodule; an error on any
            ' object stops the loop and leaves the rest unrefreshed.
            Using cmd As New SqlCommand(If(isView, "sp_refreshview", "sp_refreshsqlmodule"), cn)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.AddWithValue("@name", dr("name"))
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub
End Module
