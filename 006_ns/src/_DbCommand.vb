Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.OracleClient

Public Module _DbCommand
    ''' <summary>
    ''' Estrae un DataTable da di una Query
    ''' </summary>
    ''' <param name="cmd">Command su cui eseguire la query</param>
    ''' <returns>DataTable</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeDT(cmd As Data.Common.DbCommand) As System.Data.DataTable
        Dim odp As System.Data.Common.DbDataAdapter = Nothing

        ' The adapter is picked by provider type. Any other DbCommand throws before anything runs.
        If TypeOf cmd Is System.Data.SqlClient.SqlCommand Then
            odp = New System.Data.SqlClient.SqlDataAdapter(DirectCast(cmd, SqlCommand))
        ElseIf TypeOf cmd Is System.Data.OleDb.OleDbCommand Then
            odp = New System.Data.OleDb.OleDbDataAdapter(DirectCast(cmd, OleDbCommand))
        ElseIf TypeOf cmd Is System.Data.OracleClient.OracleCommand Then
            odp = New System.Data.OracleClient.OracleDataAdapter(DirectCast(cmd, OracleCommand))
        Else
            Throw New Exception("Tipo di DbCommand non gestito")
        End If

        Dim dt As New DataTable
        ' Fill opens a closed connection and closes it afterwards, and leaves an open one open.
        odp.Fill(dt)
        Return dt
    End Function

    ''' <summary>
    ''' Estrae un DataRow da una Query
    ''' </summary>
    ''' <param name="cmd">Command su cui eseguire la query</param>
    ''' <returns>se non ha righe torna Notihing</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeDR(cmd As Data.Common.DbCommand) As DataRow
        ' The whole result is loaded, and only its first row is returned. That row stays attached
        ' to its DataTable.
        Dim dt As DataTable = ndExeDT(cmd)
        If dt.Rows.Count > 0 Then
            Return dt.Rows(0)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Estrae un valore scalare da una query
    ''' </summary>
    ''' <param name="cmd">Command su cui eseguire la query</param>
    ''' <returns>valore scalare</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeScalar(cmd As Data.Common.DbCommand) As Object
        ' Unlike ndExeDT, ExecuteScalar needs the connection already open.
        Return cmd.ExecuteScalar
    End Function

    ''' <summary>
    ''' torna il nomero di righe inserite
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndExeNonQuery(cmd As Data.Common.DbCommand) As Object
        ' The affected-row count comes back boxed as Object and needs an open connection.
        Return cmd.ExecuteNonQuery
    End Function

    ''' <summary>
    ''' Legge dati in modalita sequenziale
    ''' </summary>
    ''' <param name="cmd">Command su cui eseguire la query</param>
    ''' <param name="ris">Lista object in cui caricare le righe</param>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub ndExeReader(cmd As Data.Common.DbCommand, ris As List(Of Object()))
        ' Needs an open connection. Rows added before an exception stay in ris, and the reader is
        ' disposed either way.
        Dim rd As Data.Common.DbDataReader = cmd.ExecuteReader

        Try
            While rd.Read
                'qui passa un oggetto array dalla dimenzione giusta.
                'list(of ..).add(rd.GetValues)  non funge bene ...
                Dim val(rd.FieldCount - 1) As Object
                rd.GetValues(val)
                ris.Add(val)
            End While
        Finally
            If Not IsNothing(rd) Then rd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' ritorna un command eseguendo il cast da dbTransaction
    ''' </summary>
    ''' <param name="t"></param>
    Friend Function ndCreateCommand(cn As Data.Common.DbConnection, t As Data.Common.DbTransaction, qry As String) As Data.Common.DbCommand
        ' t may be Nothing to run outside any transaction.
        Dim cmd As Data.Common.DbCommand = cn.CreateCommand
        cmd.Transaction = t
        cmd.CommandText = qry
        Return cmd
    End Function

    ''' <summary>
    ''' ritorna un command eseguendo il cast da dbTransaction
    ''' </summary>
    ''' <param name="t"></param>
    Friend Function ndCreateCommand(t As Data.Common.DbTransaction, qry As String) As Data.Common.DbCommand
        ' Uses the transaction's own connection, so the command and transaction always belong
        ' together.
        Return ndCreateCommand(t.Connection, t, qry)
    End Function

    ''' <summary>
    ''' esegue una query di insert mettendo in ordine pari Field-obj
    ''' </summary>
    ''' <param name="t"></param>
    ''' <param name="table"></param>
    ''' <param name="par"></param>
    Friend Function ndCreateCommandForInsertValues(cn As Data.Common.DbConnection, t As Data.Common.DbTransaction, table As String, ParamArray par() As Object) As Data.Common.DbCommand
        ' With table "T" and par {"a",1,"b",2} the text is "Insert into T (a,b) Values (@a,@b)".
        ' With no pairs it is "Insert into T () Values ()".
        Dim sqlCmd As New Text.StringBuilder("Insert into " & table & " (", 1000)
        Dim sqlVal As New Text.StringBuilder("Values (", 1000)

        Dim cmd As Data.Common.DbCommand = cn.CreateCommand
        cmd.Transaction = t

        ' par holds name/value pairs: even indexes are field names and the next index is the
        ' value. With an odd length, par(i + 1) throws.
        For i As Int32 = 0 To par.Length - 1 Step 2
            If i > 0 Then
                sqlCmd.Append(",")
                sqlVal.Append(",")
            End If
            sqlCmd.Append(par(i))
            sqlVal.Append("@" & par(i))

            Dim par2 As Data.Common.DbParameter = cmd.CreateParameter
            par2.Value = par(i + 1)
            par2.ParameterName = "@" & par(i)
            cmd.Parameters.Add(par2)
        Next
        sqlCmd.Append(") ")
        sqlVal.Append(")")

        cmd.CommandText = sqlCmd.ToString & sqlVal.ToString
        Return cmd
    End Function

    ''' <summary>
    ''' esegue una query di insert mettendo in ordine pari Field-obj
    ''' </summary>
    ''' <param name="t">Connessione</param>
    ''' <param name="par">Oggetti da inserire in ordine pari</param>
    ''' <remarks>per come è fatta la funzione, il campo next è quello da completare</remarks>
    Friend Function ndCreateCommandForInsertValues( _
            t As Data.Common.DbTransaction, _
            table As String, _
            ParamArray par() As Object) As Data.Common.DbCommand
        ' Runs on the transaction's connection and enlisted in t.
        Return ndCreateCommandForInsertValues(t.Connection, t, table, par)
    End Function

End Module
