' Stand-in for Jet (Access .mdb) through System.Data.OleDb: OleDbCommand, OleDbParameter(+Collection),
' OleDbDataReader and OleDbDataAdapter, written from the calls of ns (clsMdbDb, clsMdbTab, clsParMdb, clsDbMdb,
' clsDbMdbRowQuery, clsLogToDbMdb, _DbCommand.ndExeDT). The SQL is Jet's, turned into SQLite by
' OleDbConnection.fnJetToSqlite and run on Mono.Data.Sqlite; parameters bind by position, as in OleDb.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Inherits Common.DbCommand

        Private _sql As String = ""
        Private _cn As OleDbConnection
        Private _t As OleDbTransaction
        Private ReadOnly _par As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String)
            _sql = cmdText
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            _sql = cmdText
            _cn = connection
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection, transaction As OleDbTransaction)
            Me.New(cmdText, connection)
            _t = transaction
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return _sql
            End Get
            Set(value As String)
                _sql = value
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer = 30
        ''' <summary>
        ''' CommandType is stored but never read: StoredProcedure or TableDirect still run the text
        ''' as SQL, whereas OleDbCommand builds the call from them.
        ''' </summary>
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource

        Public Shadows Property Connection As OleDbConnection
            Get
                Return _cn
            End Get
            Set(value As OleDbConnection)
                _cn = value
            End Set
        End Property

        Protected Overrides Property DbConnection As Common.DbConnection
            Get
                Return _cn
            End Get
            Set(value As Common.DbConnection)
                _cn = value
            End Set
        End Property

        Public Shadows Property Transaction As OleDbTransaction
            Get
                Return _t
            End Get
            Set(value As OleDbTransaction)
                _t = value
            End Set
        End Property

        Protected Overrides Property DbTransaction As Common.DbTransaction
            Get
                Return _t
            End Get
            Set(value As Common.DbTransaction)
                _t = value
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _par
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As Common.DbParameterCollection
            Get
                Return _par
            End Get
        End Property

        Protected Overrides Function CreateDbParameter() As Common.DbParameter
            Return New OleDbParameter
        End Function

        ''' <summary>
        ''' Empty body: a running command is not interrupted, whereas OleDbCommand.Cancel asks the
        ''' provider to stop it.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        ''' <summary>
        ''' Prepare does nothing here; OleDbCommand prepares the command on the provider and throws
        ''' when the connection is not open.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        ''' <summary>The SQLite command for this Jet command: translated text, positional values, the transaction.</summary>
        Private Function fnSqlite() As SqliteCommand
            If _cn Is Nothing OrElse _cn.State <> ConnectionState.Open Then Throw New InvalidOperationException("ExecuteReader requires an open and available Connection. The connection's current state is closed.")
            Dim nomi As New List(Of String)
            Dim c As New SqliteCommand(OleDbConnection.fnJetToSqlite(_sql, nomi), _cn.ndSqlite)
            If _t IsNot Nothing Then c.Transaction = _t.ndSqlite
            ' Too few parameters give an InvalidOperationException here, while the real provider
            ' reports this message as an OleDbException.
            If nomi.Count > _par.Count Then Throw New InvalidOperationException("No value given for one or more required parameters.")
            For n As Integer = 0 To nomi.Count - 1
                c.Parameters.AddWithValue("@p" & n, _par(n).ndSqliteValue)
            Next
            Return c
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using c = fnSqlite()
                Return c.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using c = fnSqlite()
                Return c.ExecuteScalar()
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As OleDbDataReader
            Return New OleDbDataReader(fnSqlite(), behavior)
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As Common.DbDataReader
            Return ExecuteReader(behavior)
        End Function
    End Class

    Public Class OleDbParameter
        Inherits Common.DbParameter

        Private _type As OleDbType = OleDbType.Empty

        Public Sub New()
        End Sub

        Public Sub New(name As String, dataType As OleDbType)
            ParameterName = name
            _type = dataType
        End Sub

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        Public Property OleDbType As OleDbType
            Get
                Return _type
            End Get
            Set(value As OleDbType)
                _type = value
            End Set
        End Property

        ''' <summary>
        ''' With no OleDbType set, OleDbType stays Empty and DbType reports String whatever Value
        ''' holds; OleDbParameter infers both from the type of Value.
        ''' </summary>
        Public Overrides Property DbType As DbType
            Get
                Select Case _type
                    Case OleDbType.Boolean : Return DbType.Boolean
                    Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTimeStamp : Return DbType.DateTime
                    Case OleDbType.Binary, OleDbType.VarBinary, OleDbType.LongVarBinary : Return DbType.Binary
                    Case OleDbType.Integer : Return DbType.Int32
                    Case OleDbType.SmallInt : Return DbType.Int16
                    Case OleDbType.BigInt : Return DbType.Int64
                    Case OleDbType.Double : Return DbType.Double
                    Case Else : Return DbType.String
                End Select
            End Get
            Set(value As DbType)
                ' Setting DbType throws here, whereas OleDbParameter accepts it and sets the
                ' matching OleDbType.
                Throw New NotSupportedException("DbType: set OleDbType")
            End Set
        End Property

        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        Public Overrides Sub ResetDbType()
            ' Resetting returns to Empty, so DbType reads String; OleDbParameter goes back to
            ' inferring the type from Value.
            _type = OleDbType.Empty
        End Sub

        ''' <summary>The value as SQLite stores it for this OleDbType; Jet's True is -1.</summary>
        Friend ReadOnly Property ndSqliteValue As Object
            Get
                Dim v As Object = Value
                ' A Value of Nothing is sent as NULL here, whereas OleDb fails, reporting that the
                ' parameter has no default value.
                If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
                Select Case _type
                    Case OleDbType.Boolean : Return If(CBool(v), -1, 0)
                    Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTimeStamp : Return CDate(v)
                    Case OleDbType.TinyInt, OleDbType.UnsignedTinyInt, OleDbType.SmallInt, OleDbType.Integer, OleDbType.BigInt : Return CLng(v)
                    Case OleDbType.Single, OleDbType.Double, OleDbType.Decimal, OleDbType.Numeric, OleDbType.Currency : Return CDbl(v)
                    Case OleDbType.Char, OleDbType.VarChar, OleDbType.WChar, OleDbType.VarWChar, OleDbType.LongVarChar, OleDbType.LongVarWChar, OleDbType.BSTR : Return CStr(v)
                End Select
                If TypeOf v Is Boolean Then Return If(CBool(v), -1, 0)
                If TypeOf v Is Decimal Then Return CDbl(v)
                Return v
            End Get
        End Property
    End Class

    Public Class OleDbParameterCollection
        Inherits Common.DbParameterCollection

        Private ReadOnly _l As New List(Of OleDbParameter)

        Public Overloads Function Add(value As OleDbParameter) As OleDbParameter
            ' Any parameter is accepted, Nothing included, as well as one already in another
            ' collection; OleDbParameterCollection throws ArgumentNullException or
            ' ArgumentException for these.
            _l.Add(value)
            Return value
        End Function

        Public Overloads Function Add(parameterName As String, oleDbType As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, oleDbType))
        End Function

        Public Overloads Overrides Function Add(value As Object) As Integer
            _l.Add(DirectCast(value, OleDbParameter))
            Return _l.Count - 1
        End Function

        Public Overrides Sub AddRange(values As Array)
            For Each p As OleDbParameter In values
                _l.Add(p)
            Next
        End Sub

        Default Public Shadows Property Item(index As Integer) As OleDbParameter
            Get
                Return _l(index)
            End Get
            Set(value As OleDbParameter)
                _l(index) = value
            End Set
        End Property

        Default Public Shadows Property Item(parameterName As String) As OleDbParameter
            Get
                Dim i As Integer = IndexOf(parameterName)
                If i < 0 Then Throw New IndexOutOfRangeException("An OleDbParameter with ParameterName '" & parameterName & "' is not contained by this OleDbParameterCollection.")
                Return _l(i)
            End Get
            Set(value As OleDbParameter)
                _l(IndexOf(parameterName)) = value
            End Set
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _l.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _l
            End Get
        End Property

        Public Overrides Sub Clear()
            _l.Clear()
        End Sub

        Public Overrides Function Contains(value As Object) As Boolean
            Return _l.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(_l, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _l.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(index As Integer) As Common.DbParameter
            Return _l(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As Common.DbParameter
            Return Item(parameterName)
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return _l.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return _l.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            _l.Insert(index, DirectCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            _l.Remove(DirectCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            _l.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(parameterName As String)
            _l.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(index As Integer, value As Common.DbParameter)
            _l(index) = DirectCast(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As Common.DbParameter)
            Item(parameterName) = DirectCast(value, OleDbParameter)
        End Sub
    End Class

    ''' <summary>Reader over the SQLite reader; Close (and so Dispose) also ends the SQLite command behind it.</summary>
    Public Class OleDbDataReader
        Inherits Common.DbDataReader

        Private ReadOnly _c As SqliteCommand
        Private ReadOnly _r As SqliteDataReader

        Friend Sub New(c As SqliteCommand, behavior As CommandBehavior)
            _c = c
            _r = c.ExecuteReader(behavior)
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return _r.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _r.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _r.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _r.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _r.RecordsAffected
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return _r(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return _r(name)
            End Get
        End Property

        Public Overrides Sub Close()
            _r.Close()
            _c.Dispose()
        End Sub

        Public Overrides Function Read() As Boolean
            Return _r.Read()
        End Function

        Public Overrides Function NextResult() As Boolean
            Return _r.NextResult()
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Return _r.GetSchemaTable()
        End Function

        Public Overrides Function GetName(ordinal As Integer) As String
            Return _r.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            Return _r.GetOrdinal(name)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return _r.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return _r.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return _r.GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Return _r.GetValues(values)
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return _r.IsDBNull(ordinal)
        End Function

        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return _r.GetBoolean(ordinal)
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return _r.GetByte(ordinal)
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return _r.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return _r.GetChar(ordinal)
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return _r.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return _r.GetDateTime(ordinal)
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return _r.GetDecimal(ordinal)
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return _r.GetDouble(ordinal)
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return _r.GetFloat(ordinal)
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return _r.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return _r.GetInt16(ordinal)
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return _r.GetInt32(ordinal)
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return _r.GetInt64(ordinal)
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return _r.GetString(ordinal)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _r.GetEnumerator()
        End Function

    End Class

    Public Class OleDbDataAdapter
        Inherits Common.DbDataAdapter

        ''' <summary>
        ''' This is the only constructor here; OleDbDataAdapter also has a parameterless one and
        ''' ones taking the SQL text with a connection or connection string.
        ''' </summary>
        Public Sub New(selectCommand As OleDbCommand)
            MyBase.SelectCommand = selectCommand
        End Sub
    End Class

End Namespace
