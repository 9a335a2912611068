' Stand-in for Jet (Access .mdb) through System.Data.OleDb: OleDbConnection and OleDbTransaction, written from
' the calls of ns (clsMdbDb, clsMdbTab, clsDbMdb, clsParMdb). It does the work on SQLite through Mono's own
' Mono.Data.Sqlite: "Data Source=x.mdb" is a SQLite file; when it is missing and x.mdb.sql lies beside it,
' the file is made from that SQL text. Linked as source into the assembly that uses OleDb (ns), so the given
' code binds to these types instead of the framework's (which throw on Mono).
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Inherits Common.DbConnection

        Private _cs As String
        Friend ndSqlite As SqliteConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(JetLeft))
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            _cs = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _cs
            End Get
            Set(value As String)
                _cs = value
            End Set
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Dim b As New Common.DbConnectionStringBuilder() With {.ConnectionString = _cs}
                Dim f As Object = Nothing
                If Not b.TryGetValue("Data Source", f) Then Return ""
                ' Where the path separator is "/", backslashes in Data Source become slashes, so
                ' "db\x.mdb" opens as "db/x.mdb"; the OleDb property returns the value as written.
                Return If(IO.Path.DirectorySeparatorChar = "/"c, CStr(f).Replace("\"c, "/"c), CStr(f))
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' This is a fixed string, returned even while the connection is closed, where
                ' OleDb asks the provider and throws InvalidOperationException on a closed
                ' connection.
                Return "04.00.0000"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(ndSqlite Is Nothing, ConnectionState.Closed, ndSqlite.State)
            End Get
        End Property

        Public Overrides Sub Open()
            If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            Dim f As String = DataSource
            ' A missing file is built from the x.mdb.sql text beside it, where the Jet provider
            ' fails to open a missing .mdb.
            If Not IO.File.Exists(f) Then fnCreateFromSql(f)
            ndSqlite = New SqliteConnection(New SqliteConnectionStringBuilder() With {.DataSource = f}.ToString)
            ndSqlite.Open()
            ' Jet's catalogue of objects: Type 1 = local table, 5 = query.
            Using c As New SqliteCommand("CREATE TEMP VIEW IF NOT EXISTS MSysObjects AS SELECT name AS Name, CASE type WHEN 'table' THEN 1 ELSE 5 END AS Type " &
                                         "FROM main.sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite|_%' ESCAPE '|'", ndSqlite)
                c.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>The .mdb content ships as SQL text (x.mdb.sql); the first open makes the file from it.</summary>
        Private Shared Sub fnCreateFromSql(f As String)
            If Not IO.File.Exists(f & ".sql") Then Throw New IO.FileNotFoundException("Could not find file '" & f & "'.", f)
            Try
                Using cn As New SqliteConnection(New SqliteConnectionStringBuilder() With {.DataSource = f}.ToString)
                    cn.Open()
                    Using t = cn.BeginTransaction(), c As New SqliteCommand(IO.File.ReadAllText(f & ".sql"), cn, t)
                        c.ExecuteNonQuery()
                        t.Commit()
                    End Using
                End Using
            Catch
                IO.File.Delete(f)
                Throw
            End Try
        End Sub

        Public Overrides Sub Close()
            If ndSqlite IsNot Nothing Then ndSqlite.Dispose()
            ndSqlite = Nothing
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return BeginDbTransaction(IsolationLevel.Unspecified)
        End Function

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As Common.DbTransaction
            If State <> ConnectionState.Open Then Throw New InvalidOperationException("The connection is closed.")
            ' The requested isolation level is dropped and the SQLite transaction starts with its
            ' own default, where OleDb passes the level to the provider.
            Return New OleDbTransaction(Me, ndSqlite.BeginTransaction())
        End Function

        Public Shadows Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function

        Protected Overrides Function CreateDbCommand() As Common.DbCommand
            Return CreateCommand()
        End Function

        Public Overrides Function GetSchema(collectionName As String) As DataTable
            Return GetSchema(collectionName, Nothing)
        End Function

        ''' <summary>
        ''' The OLE DB "Tables" and "Columns" collections; restrictions are {catalog, schema, table, type or column}
        ''' and compare without regard to case, as Jet does.
        ''' </summary>
        Public Overrides Function GetSchema(collectionName As String, restrictionValues() As String) As DataTable
            If State <> ConnectionState.Open Then Throw New InvalidOperationException("The connection is closed.")
            Dim r(3) As String
            If restrictionValues IsNot Nothing Then Array.Copy(restrictionValues, r, Math.Min(4, restrictionValues.Length))
            Dim dt As New DataTable(collectionName)
            ' Only "Tables" and "Columns" are answered, each with a subset of the OLE DB rowset
            ' columns (no GUIDs, descriptions or dates). Other names throw NotSupportedException,
            ' where OleDb also answers collections such as MetaDataCollections.
            Dim isTables As Boolean = collectionName.Equals("Tables", StringComparison.OrdinalIgnoreCase)
            If isTables Then
                For Each c In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE"}
                    dt.Columns.Add(c, GetType(String))
                Next
            ElseIf collectionName.Equals("Columns", StringComparison.OrdinalIgnoreCase) Then
                For Each c In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME", "COLUMN_DEFAULT"}
                    dt.Columns.Add(c, GetType(String))
                Next
                dt.Columns.Add("ORDINAL_POSITION", GetType(Long))
                dt.Columns.Add("IS_NULLABLE", GetType(Boolean))
                dt.Columns.Add("DATA_TYPE", GetType(Integer))
                dt.Columns.Add("CHARACTER_MAXIMUM_LENGTH", GetType(Long))
                dt.Columns.Add("NUMERIC_PRECISION", GetType(Integer))
                dt.Columns.Add("NUMERIC_SCALE", GetType(Short))
            Else
                Throw New NotSupportedException("GetSchema: collection " & collectionName)
            End If
            Using c As New SqliteCommand("SELECT name, CASE type WHEN 'table' THEN 'TABLE' ELSE 'VIEW' END FROM sqlite_master " &
                                         "WHERE type IN ('table','view') AND name NOT LIKE 'sqlite|_%' ESCAPE '|' ORDER BY name", ndSqlite),
                  rd = c.ExecuteReader()
                While rd.Read()
                    Dim t As String = rd.GetString(0)
                    If Not fnMatch(r(2), t) Then Continue While
                    If isTables Then
                        ' TABLE_TYPE here is only "TABLE" or "VIEW", while Jet also reports types
                        ' such as "SYSTEM TABLE". A restriction on those types therefore finds
                        ' nothing here.
                        If fnMatch(r(3), rd.GetString(1)) Then dt.Rows.Add(Nothing, Nothing, t, rd.GetString(1))
                    Else
                        fnAddColumns(dt, t, r(3))
                    End If
                End While
            End Using
            Return dt
        End Function

        Private Sub fnAddColumns(dt As DataTable, t As String, colRestriction As String)
            Using c As New SqliteCommand("SELECT name, type, ""notnull"", dflt_value, pk, cid FROM pragma_table_info(@t)", ndSqlite)
                c.Parameters.AddWithValue("@t", t)
                Using rd = c.ExecuteReader()
                    While rd.Read()
                        If Not fnMatch(colRestriction, rd.GetString(0)) Then Continue While
                        Dim tipo As String = If(rd.IsDBNull(1), "", rd.GetString(1))
                        Dim len As Object = DBNull.Value
                        Dim oleType As OleDbType = fnOleDbType(tipo)
                        If oleType = OleDbType.WChar Then
                            Dim m = Text.RegularExpressions.Regex.Match(tipo, "\((\d+)\)")
                            len = If(m.Success, CLng(m.Groups(1).Value), 0L)
                        End If
                        ' NUMERIC_PRECISION and NUMERIC_SCALE are always empty, where Jet fills
                        ' the precision of numeric columns. CHARACTER_MAXIMUM_LENGTH is the number
                        ' in the declared type, e.g. 50 for VARCHAR(50), or 0 when none is given.
                        dt.Rows.Add(Nothing, Nothing, t, rd.GetString(0), If(rd.IsDBNull(3), Nothing, rd.GetValue(3).ToString),
                                    rd.GetInt64(5) + 1, rd.GetInt64(2) = 0 AndAlso rd.GetInt64(4) = 0, CInt(oleType), len, DBNull.Value, DBNull.Value)
                    End While
                End Using
            End Using
        End Sub

        Private Shared Function fnMatch(restriction As String, value As String) As Boolean
            Return restriction Is Nothing OrElse restriction.Equals(value, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>OleDbType that Jet reports for a column, from the SQLite declared type.</summary>
        Friend Shared Function fnOleDbType(declType As String) As OleDbType
            Dim t As String = declType.ToUpperInvariant
            If t.Contains("CHAR") OrElse t.Contains("TEXT") OrElse t.Contains("MEMO") Then Return OleDbType.WChar
            If t.Contains("BIGINT") Then Return OleDbType.BigInt
            If t.Contains("SMALLINT") Then Return OleDbType.SmallInt
            If t.Contains("TINYINT") OrElse t = "BYTE" Then Return OleDbType.UnsignedTinyInt
            If t.Contains("BIT") OrElse t.Contains("BOOL") OrElse t.Contains("YESNO") Then Return OleDbType.Boolean
            If t.Contains("INT") OrElse t.Contains("COUNTER") OrElse t = "LONG" Then Return OleDbType.Integer
            If t.Contains("DATE") OrElse t.Contains("TIME") Then Return OleDbType.Date
            If t.Contains("CURRENCY") OrElse t.Contains("MONEY") Then Return OleDbType.Currency
            If t.Contains("DEC") OrElse t.Contains("NUMERIC") Then Return OleDbType.Numeric
            If t.Contains("REAL") OrElse t.Contains("SINGLE") Then Return OleDbType.Single
            If t.Contains("DOUBLE") OrElse t.Contains("FLOAT") Then Return OleDbType.Double
            If t.Contains("BLOB") OrElse t.Contains("BINARY") OrElse t.Contains("IMAGE") OrElse t.Contains("OLE") Then Return OleDbType.Binary
            Return OleDbType.WChar
        End Function

        ''' <summary>
        ''' Jet SQL to SQLite: "..." string literals become '...', True/False become -1/0 (Jet's values), Left( becomes
        ''' jet_left(, and the parameter markers (@name or ?) become @p0, @p1... in order of first appearance, because
        ''' OleDb binds parameters by position. [names], '...' and `...` pass as they are (SQLite reads them the same way).
        ''' </summary>
        Friend Shared Function fnJetToSqlite(sql As String, nomi As List(Of String)) As String
            Dim sb As New Text.StringBuilder(sql.Length + 16)
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                Dim j As Integer = i + 1
                If c = "'"c OrElse c = "["c OrElse c = "`"c OrElse c = """"c Then
                    j = sql.IndexOf(If(c = "["c, "]"c, c), i + 1)
                    If j < 0 Then j = sql.Length - 1
                    If c = """"c Then
                        sb.Append("'"c).Append(sql.Substring(i + 1, j - i - 1).Replace("'", "''")).Append("'"c)
                    Else
                        sb.Append(sql, i, j - i + 1)
                    End If
                    j += 1
                ElseIf c = "?"c OrElse (c = "@"c AndAlso j < sql.Length AndAlso (Char.IsLetter(sql(j)) OrElse sql(j) = "_"c)) Then
                    While c = "@"c AndAlso j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c)
                        j += 1
                    End While
                    Dim nome As String = If(c = "?"c, Nothing, sql.Substring(i, j - i))
                    Dim n As Integer = If(nome Is Nothing, -1, nomi.FindIndex(Function(x) nome.Equals(x, StringComparison.OrdinalIgnoreCase)))
                    If n < 0 Then
                        nomi.Add(nome)
                        n = nomi.Count - 1
                    End If
                    sb.Append("@p").Append(n)
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c)
                        j += 1
                    End While
                    Dim w As String = sql.Substring(i, j - i)
                    If w.Equals("left", StringComparison.OrdinalIgnoreCase) AndAlso sql.Substring(j).TrimStart().StartsWith("(") Then w = "jet_left"
                    sb.Append(If(w.Equals("true", StringComparison.OrdinalIgnoreCase), "-1", If(w.Equals("false", StringComparison.OrdinalIgnoreCase), "0", w)))
                Else
                    sb.Append(c)
                End If
                i = j
            End While
            Return sb.ToString
        End Function

        ''' <summary>Jet's Left(text, n), used by the MSysObjects query of clsMdbDb (LEFT is a keyword in SQLite).</summary>
        <SqliteFunction(Name:="jet_left", Arguments:=2, FuncType:=FunctionType.Scalar)>
        Private Class JetLeft
            Inherits SqliteFunction
            Public Overrides Function Invoke(args() As Object) As Object
                If IsDBNull(args(0)) OrElse args(0) Is Nothing Then Return DBNull.Value
                Dim s As String = Convert.ToString(args(0))
                Return s.Substring(0, Math.Min(s.Length, Convert.ToInt32(args(1))))
            End Function
        End Class
    End Class

    Public Class OleDbTransaction
        Inherits Common.DbTransaction

        Private ReadOnly _cn As OleDbConnection
        Friend ReadOnly ndSqlite As SqliteTransaction

        Friend Sub New(cn As OleDbConnection, t As SqliteTransaction)
            _cn = cn
            ndSqlite = t
        End Sub

        Public Shadows ReadOnly Property Connection As OleDbConnection
            Get
                Return _cn
            End Get
        End Property

        Protected Overrides ReadOnly Property DbConnection As Common.DbConnection
            Get
                Return _cn
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return ndSqlite.IsolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            ndSqlite.Commit()
        End Sub

        Public Overrides Sub Rollback()
            ndSqlite.Rollback()
        End Sub
    End Class

End Namespace
