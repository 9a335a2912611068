Public Module _DbConnection
    ''' <summary>
    ''' Estrae un DataTable da di una Query
    ''' </summary>
    ''' <param name="cn">Connessione su cui eseguire la query</param>
    ''' <returns>DataTable</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeDT(cn As Data.Common.DbConnection, query As String) As DataTable
        ' The command has no transaction. A closed connection is opened and closed by the adapter.
        Return ndCreateCommand(cn, Nothing, query).ndExeDT
    End Function

    ''' <summary>
    ''' Estrae un DataRow da di una Query
    ''' </summary>
    ''' <param name="cn">Connessione su cui eseguire la query</param>
    ''' <returns>se non ha righe torna Notihing</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeDR(cn As Data.Common.DbConnection, query As String) As DataRow
        ' The whole query runs and only the first row is kept. No rows returns Nothing.
        Return ndCreateCommand(cn, Nothing, query).ndExeDR
    End Function
    ''' <summary>
    ''' Estrae un valore scalare da una query
    ''' </summary>
    ''' <param name="cn">Connessione su cui eseguire la query</param>
    ''' <returns>valore scalare</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeScalar(cn As Data.Common.DbConnection, query As String) As Object
        ' The connection must already be open. Nothing opens it here.
        Dim cmd As Data.Common.DbCommand = ndCreateCommand(cn, Nothing, query)

        Return cmd.ExecuteScalar()
    End Function
    ''' <summary>
    ''' torna il nomero di righe inserite
    ''' </summary>
    ''' <param name="cn"></param>
    ''' <param name="query"></param>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeNonQuery(cn As Data.Common.DbConnection, query As String) As Object
        ' The connection must be open. The affected-row count comes back boxed as Object.
        Dim cmd As Data.Common.DbCommand = ndCreateCommand(cn, Nothing, query)

        Return cmd.ExecuteNonQuery
    End Function

    ''' <summary>
    ''' esegue una query di insert mettendo in ordine pari Field-obj
    ''' </summary>
    ''' <param name="cn">Connessione</param>
    ''' <param name="table">Tabella su cui inserire il dato</param>
    ''' <param name="par">Oggetti da inserire in ordine pari</param>
    ''' <returns>numero di righe inserite</returns>
    ''' <remarks>per come è fatta la funzione, il campo next è quello da completare</remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndInsertValues( _
            cn As Data.Common.DbConnection, _
            table As String, _
            ParamArray par() As Object) As Integer
        ' Builds a parameterised insert from name/value pairs and runs it outside any transaction.
        ' The par length must be even. Returns the rows affected.
        Return ndCreateCommandForInsertValues(cn, Nothing, table, par).ExecuteNonQuery
    End Function
End Module
