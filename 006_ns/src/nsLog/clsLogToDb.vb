' Two iLogWriter implementations insert one row per log entry into a database table: one goes
' through OleDb with a clsDbMdb wrapper, the other through SqlClient with a clsDbSql wrapper. Each
' is built with a minimum level, a database wrapper and a table name, and keeps them unchanged. On
' each ndWrite call it asks the wrapper for a connection, runs a single parameterised insert and
' disposes that connection. Neither class compares an entry against its level; ndLogLevel only
' reports the level so the caller can filter.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Namespace nsLog
Public Class clsLogToDbMdb
    ' così il client può specificare il livello minimo di log da scrivere
    Implements iLogWriter
    Private _logLevel As enLogEntryType
    ''' <summary>
    ''' Used only inside ndWrite to get a connection per write; no connection is kept in a field.
    ''' </summary>
    Private _db As clsDbMdb
    ''' <summary>
    ''' Concatenated verbatim into the insert statement, so it must already be a valid table name
    ''' for the target database.
    ''' </summary>
    Private _tableName As String
    Public Sub New(ByVal logLevel As enLogEntryType, ByVal db As clsDbMdb, ByVal tableName As String)
        _logLevel = logLevel
        _db = db
        _tableName = tableName
    End Sub
    Public Sub ndWrite(ByVal logEntryType As enLogEntryType, ByVal time As Date, ByVal hostName As String, ByVal IP As String, ByVal source As String, ByVal operation As String, ByVal msg As String, ByVal details As String, ByVal data As Byte(), ByVal durata As Decimal) Implements iLogWriter.ndWrite
        ' *** inserisco messaggio in DB ***
        Using oleCn As System.Data.OleDb.OleDbConnection = _db.ndOpenCn
            Dim oleCmdIns As New OleDbCommand("", oleCn)
            ' Time is bracketed so Jet reads it as a column name rather than a keyword. OleDb
            ' binds placeholders by position, not by name, so the Parameters.Add calls below must
            ' keep this exact column order.
            oleCmdIns.CommandText = "insert into " & _tableName & " (logEntryType, [time], hostName, IP, source, operation, msg, details, data, durata) values (@logEntryType, @time, @hostName, @IP, @source, @operation, @msg, @details, @data, @durata)"
            ' The enum is stored as its numeric value in a smallint column.
            oleCmdIns.Parameters.Add("@logEntryType", OleDbType.SmallInt).Value = logEntryType
            oleCmdIns.Parameters.Add("@time", OleDbType.Date).Value = time
            ' Each text field goes through _object.nvl with an empty string as the fallback before
            ' binding.
            oleCmdIns.Parameters.Add("@hostName", OleDbType.VarChar).Value = _object.nvl(hostName, "")
            oleCmdIns.Parameters.Add("@IP", OleDbType.VarChar).Value = _object.nvl(IP, "")
            oleCmdIns.Parameters.Add("@source", OleDbType.VarChar).Value = _object.nvl(source, "")
            oleCmdIns.Parameters.Add("@operation", OleDbType.VarChar).Value = _object.nvl(operation, "")
            oleCmdIns.Parameters.Add("@msg", OleDbType.VarChar).Value = _object.nvl(msg, "")
            oleCmdIns.Parameters.Add("@details", OleDbType.VarChar).Value = _object.nvl(details, "")
            ' A Nothing payload is stored as NULL rather than as an empty binary value.
            oleCmdIns.Parameters.Add("@data", OleDbType.VarBinary).Value = IIf(IsNothing(data), DBNull.Value, data)
            ' -1 is the no-duration value: durata -1 stores NULL, while 2.5 stores 2.5 converted
            ' to a double.
            oleCmdIns.Parameters.Add("@durata", OleDbType.Double).Value = IIf(durata = -1, DBNull.Value, durata)
            oleCmdIns.ExecuteNonQuery()
        End Using
    End Sub
    Public ReadOnly Property ndLogLevel() As enLogEntryType Implements iLogWriter.ndLogLevel
        Get
            Return _logLevel
        End Get
    End Property
End Class
'' ************************************************************************
Public Class clsLogToDbSql
    ' così il client può specificare il livello minimo di log da scrivere
    Implements iLogWriter
    Private _logLevel As enLogEntryType
    Private _db As clsDbSql
    Private _tableName As String
    Public Sub New(ByVal logLevel As enLogEntryType, ByVal db As clsDbSql, ByVal tableName As String)
        _logLevel = logLevel
        _db = db
        _tableName = tableName
    End Sub
    Public Sub ndWrite(ByVal logEntryType As enLogEntryType, ByVal time As Date, ByVal hostName As String, ByVal IP As String, ByVal source As String, ByVal operation As String, ByVal msg As String, ByVal details As String, ByVal data As Byte(), ByVal durata As Decimal) Implements iLogWriter.ndWrite
        ' *** inserisco messaggio in DB ***
        Using oleCn As SqlConnection = _db.ndOpenCn
            Dim oleCmdIns As New SqlCommand("", oleCn)
            ' SqlClient matches parameters by name, so their order below does not have to follow
            ' this column list.
            oleCmdIns.CommandText = "insert into " & _tableName & " (logEntryType, time, hostName, IP, source, operation, msg, details, data, durata) values (@logEntryType, @time, @hostName, @IP, @source, @operation, @msg, @details, @data, @durata)"
            oleCmdIns.Parameters.Add("@logEntryType", SqlDbType.SmallInt).Value = logEntryType
            oleCmdIns.Parameters.Add("@time", SqlDbType.DateTime).Value = time
            oleCmdIns.Parameters.Add("@hostName", SqlDbType.VarChar).Value = _object.nvl(hostName, "")
            oleCmdIns.Parameters.Add("@IP", SqlDbType.VarChar).Value = _object.nvl(IP, "")
            oleCmdIns.Parameters.Add("@source", SqlDbType.VarChar).Value = _object.nvl(source, "")
            oleCmdIns.Parameters.Add("@operation", SqlDbType.VarChar).Value = _object.nvl(operation, "")
            oleCmdIns.Parameters.Add("@msg", SqlDbType.VarChar).Value = _object.nvl(msg, "")
            oleCmdIns.Parameters.Add("@details", SqlDbType.VarChar).Value = _object.nvl(details, "")
            oleCmdIns.Parameters.Add("@data", SqlDbType.VarBinary).Value = IIf(IsNothing(data), DBNull.Value, data)
            ' The duration keeps its Decimal type here, unlike the Double used on the OleDb side;
            ' -1 still maps to NULL.
            oleCmdIns.Parameters.Add("@durata", SqlDbType.Decimal).Value = IIf(durata = -1, DBNull.Value, durata)
            oleCmdIns.ExecuteNonQuery()
        End Using
    End Sub
    Public ReadOnly Property ndLogLevel() As enLogEntryType Implements iLogWriter.ndLogLevel
        Get
            Return _logLevel
        End Get
    End Property
End Class
End Namespace
