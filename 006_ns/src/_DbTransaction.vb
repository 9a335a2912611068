Public Module _DbTransaction
    ''' <summary>
    ''' Estrae un DataTable da di una Query
    ''' </summary>
    ''' <param name="t">transizione su cui eseguire la query</param>
    ''' <returns>DataTable</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeDT(t As Data.Common.DbTransaction, query As String) As DataTable
        ' The command runs on t.Connection and is enlisted in t, so it sees the transaction's
        ' uncommitted changes.
        Return _DbCommand.ndCreateCommand(t, query).ndExeDT
    End Function

    ''' <summary>
    ''' Estrae un DataRow da di una Query
    ''' </summary>
    ''' <param name="t">transizione su cui eseguire la query</param>
    ''' <returns>se non ha righe torna Notihing</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeDR(t As Data.Common.DbTransaction, query As String) As DataRow
        ' Only the first row is returned, or Nothing when the query yields no rows.
        Return _DbCommand.ndCreateCommand(t, query).ndExeDR
    End Function

    ''' <summary>
    ''' Estrae un valore scalare da una query
    ''' </summary>
    ''' <param name="t">transizione su cui eseguire la query</param>
    ''' <returns>valore scalare</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeScalar(t As Data.Common.DbTransaction, query As String) As Object
        Dim cmd As Data.Common.DbCommand = _DbCommand.ndCreateCommand(t, query)

        ' The connection behind t must be open, which any active transaction implies.
        Return cmd.ndExeScalar()
    End Function
    ''' <summary>
    ''' torna il nomero di righe inserite
    ''' </summary>
    ''' <param name="t"></param>
    ''' <param name="query"></param>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeNonQuery(t As Data.Common.DbTransaction, query As String) As Object
        Dim cmd As Data.Common.DbCommand = _DbCommand.ndCreateCommand(t, query)

        ' Its effect is undone if t is rolled back.
        Return cmd.ndExeNonQuery
    End Function
    ''' <summary>
    ''' esegue una query di insert mettendo in ordine pari Field-obj
    ''' </summary>
    ''' <param name="t">transizione su cui eseguire la query</param>
    ''' <param name="table">Tabella su cui inserire il dato</param>
    ''' <param name="par">Oggetti da inserire in ordine pari</param>
    ''' <returns>numero di righe inserite</returns>
    ''' <remarks>per come è fatta la funzione, il campo next è quello da completare</remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndInsertValues( _
                t As Data.Common.DbTransaction, _
               table As String, _
               ParamArray par() As Object) As Integer
        ' The insert belongs to t and is undone by a rollback. par holds name/value pairs, so its
        ' length must be even.
        Return _DbCommand.ndCreateCommandForInsertValues(t, table, par).ExecuteNonQuery
    End Function
End Module
