' Stand-in for SQL Server: one client session on PostgreSQL (database = schema, transactions, statement-level rollback, results with T-SQL types).
Imports System.Collections.Concurrent
Imports System.Data
Imports NpgsqlTypes

''' <summary>What one statement gave back.</summary>
Public Class Risultato
    Public Cols As List(Of Col)
    Public Rows As New List(Of Object())
    Public Count As Long = -1
    Public Err As SqlErr
    Public NuovoDb As String
End Class

''' <summary>A parameter as it came over TDS.</summary>
Public Class Parametro
    Public Nome As String, Tipo As Col, Valore As Object, Uscita As Boolean
End Class

Public Class Sessione
    Public Shared PgBase As String = "Host=127.0.0.1;Port=5432;Database=postgres"
    ' column comments of the tables, by (table oid, attnum): declared name, T-SQL type; emptied after DDL
    Private Shared ReadOnly meta As New ConcurrentDictionary(Of String, String())
    Private ReadOnly cn As NpgsqlConnection
    Private tx As NpgsqlTransaction
    Public Database As String, DbLogin As String, TxId As Long
    Private fmtOnly As Boolean
    Private Shared ReadOnly Log As Boolean = Environment.GetEnvironmentVariable("TDS_LOG") = "1"

    Public Sub New(utente As String, pwd As String, db As String)
        cn = New NpgsqlConnection(PgBase & ";Username=" & utente & ";Password=" & pwd)
        Try
            cn.Open()
        Catch ex As PostgresException When ex.SqlState = "28P01" OrElse ex.SqlState = "28000"
            Throw New SqlErr(18456, "Login failed for user '" & utente & "'.")
        End Try
        If db = "" Then db = "master"
        Usa(db)
        DbLogin = Database
    End Sub

    Public ReadOnly Property InTx As Boolean
        Get
            Return tx IsNot Nothing
        End Get
    End Property

    Public Sub Chiudi()
        cn.Dispose()
    End Sub

    Private Sub Usa(db As String)
        If Comando("select count(*) from pg_namespace where nspname = $1", New NpgsqlParameter With {.Value = db.ToLowerInvariant()}) = 0 Then
            Throw New SqlErr(911, "Database '" & db & "' does not exist. Make sure that the name is entered correctly.")
        End If
        Comando("set search_path to " & Id(db, True) & ", tsql")
        Database = db
    End Sub

    Private Function Comando(sql As String, ParamArray p() As NpgsqlParameter) As Object
        Using c As New NpgsqlCommand(sql, cn)
            c.Parameters.AddRange(p)
            Return c.ExecuteScalar()
        End Using
    End Function

    ' ---- transactions (the TDS transaction manager) ----
    Public Sub Inizia()
        ' SQL Server allows nested BEGIN TRANSACTION and counts the depth in @@TRANCOUNT; this
        ' stub holds one PostgreSQL transaction per session and refuses a second with 3902.
        If tx IsNot Nothing Then Throw New SqlErr(3902, "Nested transactions are not supported by the stand-in.")
        tx = cn.BeginTransaction(IsolationLevel.ReadCommitted) : TxId += 1
    End Sub
    Public Sub Fine(conferma As Boolean)
        If tx Is Nothing Then Throw New SqlErr(If(conferma, 3902, 3903), "The " & If(conferma, "COMMIT", "ROLLBACK") & " TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        If conferma Then tx.Commit() Else tx.Rollback()
        tx.Dispose() : tx = Nothing
    End Sub
    ''' <summary>Pooled connection reused: as fresh as after login.</summary>
    Public Sub Reset()
        If tx IsNot Nothing Then Fine(False)
        Comando("discard temp")
        Usa(DbLogin) : fmtOnly = False
    End Sub

    ''' <summary>Runs a T-SQL batch (pars: parameters of sp_executesql by lower-case name).</summary>
    Public Function Batch(testo As String, pars As Dictionary(Of String, Parametro)) As List(Of Risultato)
        Dim ris As New List(Of Risultato)
        If pars Is Nothing Then pars = New Dictionary(Of String, Parametro)
        Try
            For Each st In Dividi(Lex(testo))
                Dim r = Istruzione(st, pars)
                If r IsNot Nothing Then ris.Add(r)
                ' The batch stops at the first failed statement, whereas SQL Server goes on with
                ' the next statement after statement-level errors such as a constraint violation.
                If r IsNot Nothing AndAlso r.Err IsNot Nothing Then Exit For
            Next
        Catch ex As SqlErr
            ris.Add(New Risultato With {.Err = ex})
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
            ris.Add(New Risultato With {.Err = New SqlErr(102, "Incorrect syntax: " & ex.Message)}) ' what the stand-in can't translate
        End Try
        Return ris
    End Function

    Private Function Istruzione(st As List(Of Tok), pars As Dictionary(Of String, Parametro)) As Risultato
        If st(0).Kw("set") Then
            ' Every SET option except FMTONLY is dropped without effect, so settings such as
            ' NOCOUNT, which in SQL Server suppresses the row counts, change nothing here.
            If st.Count > 2 AndAlso st(1).Kw("fmtonly") Then fmtOnly = st(2).Kw("on")
            Return Nothing
        End If
        If st(0).Kw("use") AndAlso st.Count > 1 Then
            Try
                Usa(st(1).Parts(0))
            Catch ex As SqlErr
                Return New Risultato With {.Err = ex}
            End Try
            Return New Risultato With {.NuovoDb = Database}
        End If
        Dim tr As Traduzione
        Try
            tr = Traduci(st, pars.Keys)
        Catch ex As SqlErr
            Return New Risultato With {.Err = ex}
        End Try
        If tr.Sql = "" OrElse (fmtOnly AndAlso tr.Tipo <> "select") Then Return Nothing
        Dim p = tr.Par.Select(Function(n) PgPar(pars(n))).ToArray()
        Return Esegui(tr.Sql, p, tr.Tipo, tr.Dopo)
    End Function

    ''' <summary>Stored procedure called by name: the function with its INOUT parameters; outputs go back into pars.</summary>
    Public Function Procedura(nome As String, pars As List(Of Parametro)) As Risultato
        Dim f = NomePg(Lex(nome)(0))
        ' Arguments are bound by position as $1, $2 and so on, and their names are ignored, unlike
        ' SQL Server, which matches named RPC parameters to the procedure's parameters by name.
        Dim sql = "select * from " & f & "(" & String.Join(",", pars.Select(Function(x, k) "$" & (k + 1))) & ")"
        Dim r = Esegui(sql, pars.Select(Function(x) PgPar(x)).ToArray(), "exec", Nothing)
        If r.Err Is Nothing AndAlso r.Rows.Count > 0 Then
            For Each x In pars.Where(Function(y) y.Uscita)
                Dim k = r.Cols.FindIndex(Function(c) c.Name.Equals("p_" & x.Nome.TrimStart("@"c), StringComparison.OrdinalIgnoreCase))
                If k >= 0 Then x.Valore = r.Rows(0)(k)
            Next
            r = New Risultato
        End If
        Return r
    End Function

    Private Shared Function PgPar(x As Parametro) As NpgsqlParameter
        Dim p As New NpgsqlParameter With {.Value = x.Valore}
        Select Case x.Tipo.Tipo
            Case &H26
                p.NpgsqlDbType = If(x.Tipo.Len <= 2, NpgsqlDbType.Smallint, If(x.Tipo.Len = 4, NpgsqlDbType.Integer, NpgsqlDbType.Bigint))
                If x.Tipo.Len = 1 AndAlso TypeOf x.Valore Is Byte Then p.Value = CShort(x.Valore)
            Case &H68 : p.NpgsqlDbType = NpgsqlDbType.Boolean
            Case &H6D : p.NpgsqlDbType = If(x.Tipo.Len = 4, NpgsqlDbType.Real, NpgsqlDbType.Double)
                If x.Tipo.Len = 4 AndAlso TypeOf x.Valore Is Double Then p.Value = CSng(x.Valore)
            Case &H6A, &H6C, &H6E : p.NpgsqlDbType = NpgsqlDbType.Numeric
            Case &H6F, &H2A, &H2B : p.NpgsqlDbType = NpgsqlDbType.Timestamp
            Case &H28 : p.NpgsqlDbType = NpgsqlDbType.Date
            Case &H29 : p.NpgsqlDbType = NpgsqlDbType.Time
            Case &H24 : p.NpgsqlDbType = NpgsqlDbType.Uuid
            Case &HA5, &HAD, &H22 : p.NpgsqlDbType = NpgsqlDbType.Bytea
            Case Else : p.NpgsqlDbType = NpgsqlDbType.Unknown ' strings: PostgreSQL converts them as the context needs, as SQL Server does
        End Select
        Return p
    End Function

    ''' <summary>Runs one PostgreSQL statement; inside a transaction under a savepoint, so an error undoes only that statement as in SQL Server.</summary>
    Private Function Esegui(sql As String, p() As NpgsqlParameter, tipo As String, dopo As List(Of String)) As Risultato
        Dim r As New Risultato
        If Log Then Console.WriteLine(sql)
        If tx IsNot Nothing Then Comando("savepoint tds")
        Try
            Using c As New NpgsqlCommand(sql, cn, tx)
                c.Parameters.AddRange(p)
                Dim schemaCols As System.Collections.ObjectModel.ReadOnlyCollection(Of Schema.NpgsqlDbColumn) = Nothing
                Using rd = c.ExecuteReader(If(fmtOnly, CommandBehavior.SchemaOnly, CommandBehavior.Default))
                    If rd.FieldCount > 0 Then
                        schemaCols = rd.GetColumnSchema()
                        While rd.Read()
                            Dim v(rd.FieldCount - 1) As Object
                            rd.GetValues(v) : r.Rows.Add(v)
                        End While
                        r.Count = r.Rows.Count
                    ElseIf {"insert", "update", "delete"}.Contains(tipo) Then
                        r.Count = rd.RecordsAffected
                    End If
                End Using
                If schemaCols IsNot Nothing Then r.Cols = Colonne(schemaCols, r.Rows)
            End Using
            If dopo IsNot Nothing Then
                For Each d In dopo : Comando(d) : Next
            End If
            If {"create", "alter", "drop"}.Contains(tipo) Then meta.Clear()
            If tx IsNot Nothing Then Comando("release savepoint tds")
        Catch ex As PostgresException
            If tx IsNot Nothing Then Comando("rollback to savepoint tds; release savepoint tds")
            r = New Risultato With {.Err = Errore(ex)}
            If Log Then Console.WriteLine("  -> " & r.Err.Numero & " " & ex.Message)
        End Try
        Return r
    End Function

    ''' <summary>Result columns in T-SQL types: a table column by the comment that holds its declared name and type, anything else by its PostgreSQL type.</summary>
    Private Function Colonne(sc As IList(Of Schema.NpgsqlDbColumn), rows As List(Of Object())) As List(Of Col)
        Dim mancano = sc.Where(Function(x) x.TableOID <> 0 AndAlso Not meta.ContainsKey(x.TableOID & "." & x.ColumnAttributeNumber)).Select(Function(x) CLng(x.TableOID)).Distinct().ToArray()
        If mancano.Length > 0 Then
            Using c As New NpgsqlCommand("select attrelid::bigint, attnum, attname, attnotnull, coalesce(col_description(attrelid, attnum), '') from pg_attribute where attrelid = any($1::oid[]) and attnum > 0", cn)
                c.Parameters.Add(New NpgsqlParameter With {.Value = mancano})
                Using rd = c.ExecuteReader()
                    While rd.Read()
                        meta(rd.GetInt64(0) & "." & rd.GetInt16(1)) = {rd.GetString(2), rd.GetBoolean(3).ToString(), rd.GetString(4)}
                    End While
                End Using
            End Using
        End If
        Dim r As New List(Of Col)
        For k = 0 To sc.Count - 1
            Dim x = sc(k), m As String() = Nothing, col As Col = Nothing
            If x.TableOID <> 0 AndAlso meta.TryGetValue(x.TableOID & "." & x.ColumnAttributeNumber, m) AndAlso m(2).Contains("|"c) Then
                Dim d = m(2).Split("|"c)
                col = Col.DaTsql(d(1), Val(d(2)), Val(d(3)), Val(d(4)))
                col.Nullable = m(1) <> "True"
                col.Name = If(x.ColumnName = m(0), d(0), x.ColumnName)
            Else
                Dim kk = k
                Select Case x.DataTypeName
                    Case "boolean" : col = Col.DaTsql("bit", 0, 0, 0)
                    Case "smallint" : col = Col.DaTsql("smallint", 0, 0, 0)
                    Case "integer" : col = Col.DaTsql("int", 0, 0, 0)
                    Case "bigint" : col = Col.DaTsql("bigint", 0, 0, 0)
                    Case "real" : col = Col.DaTsql("real", 0, 0, 0)
                    Case "double precision" : col = Col.DaTsql("float", 0, 0, 0)
                    Case "date" : col = Col.DaTsql("date", 0, 0, 0)
                    Case "time without time zone", "interval" : col = Col.DaTsql("time", 0, 0, 0)
                    Case "bytea" : col = Col.DaTsql("varbinary", -1, 0, 0)
                    Case "uuid" : col = Col.DaTsql("uniqueidentifier", 0, 0, 0)
                    Case Else
                        If x.DataTypeName.StartsWith("timestamp") Then
                            col = Col.DaTsql("datetime", 0, 0, 0)
                        ElseIf x.DataTypeName.StartsWith("numeric") Then
                            Dim sc0 = If(x.NumericScale, rows.Select(Function(v) If(TypeOf v(kk) Is Decimal, CInt(CDec(v(kk)).Scale), 0)).DefaultIfEmpty(0).Max())
                            col = Col.DaTsql("decimal", 0, If(x.NumericPrecision, 38), sc0)
                            If x.NumericScale Is Nothing Then col.Prec = 38
                        Else
                            col = Col.DaTsql("nvarchar", -1, 0, 0)
                        End If
                End Select
            End If
            If col.Name = "" AndAlso x.ColumnName <> "?column?" Then col.Name = x.ColumnName
            r.Add(col)
        Next
        Return r
    End Function

    ''' <summary>PostgreSQL error → SQL Server error number.</summary>
    Private Shared Function Errore(ex As PostgresException) As SqlErr
        Dim n As Integer
        Select Case ex.SqlState
            Case "42P01" : n = 208
            Case "42703" : n = 207
            Case "23505" : n = 2627
            Case "23503" : n = 547
            Case "23502" : n = 515
            Case "23514" : n = 547
            Case "22001" : n = 8152
            Case "42601" : n = 102
            Case "22P02", "22007", "22008" : n = 245
            Case "22003" : n = 8115
            Case "22012" : n = 8134
            Case "40P01", "40001" : n = 1205
            Case "42P07" : n = 2714
            Case "42P06" : n = 1801
            Case "3F000" : n = 911
            Case "42883" : n = 195
            Case "42501" : n = 229
            ' Any PostgreSQL state without a mapping becomes 50000, the number SQL Server gives
            ' user RAISERROR messages, and the client sees the PostgreSQL message text.
            Case Else : n = 50000
        End Select
        Return New SqlErr(n, ex.MessageText)
    End Function
End Class
