' Wraps one SQL Server database reached with SQL authentication. The constructor builds a pooled
' connection string and at once reads the base-table names into a dictionary of clsSqlTab objects,
' or of the type returned by getTabType. Query helpers open a fresh connection through fnOpenCn
' for each call, unless the command they are given already has a connection, possibly from a
' transaction; in that case they run on it and leave it open. Insert and update builders produce
' parameterized SqlCommands, either from a name-value dictionary checked against a loaded table's
' fields or from a DataRow's columns. The type-mapping functions supply the SqlDbType of those
' parameters.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Text

Namespace nsDB
''' <summary>
''' Si occupa della gestione del database
''' </summary>
''' <remarks></remarks>
Public Class clsSqlDb
    Inherits System.Object

    ''' <summary>
    ''' Stringa di connessione
    ''' </summary>
    ''' <remarks></remarks>
    Protected _StrConnection As String
    ''' <summary>
    ''' Set once by the constructor and returned by both ndDatabaseName and getDbName.
    ''' </summary>
    Private _databaseName As String
    ''' <summary>
    ''' Maps table name to table object, filled only by fnLoadInfoTabelle during construction with
    ''' the ndGen comparer deciding key equality; tables created in the database afterwards are not
    ''' added.
    ''' </summary>
    Private _LstTab As Dictionary(Of String, clsSqlTab)
    '********************************************************************************************************************************************
    '********************************************************************************************************************************************
    '						Property
    '********************************************************************************************************************************************
    '********************************************************************************************************************************************

#Region "Properties"
    Private _istanza As String
    ''' <summary>
    ''' Istanza utilizzata
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ndIstanza() As String
        Get
            Return _istanza
        End Get
    End Property
    ''' <summary>
    ''' Nome del database
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ndDatabaseName() As String
        Get
            Return _databaseName
        End Get
    End Property

    Private _user As String
    ''' <summary>
    ''' Username di connessione
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ndUser() As String
        Get
            Return _user
        End Get
    End Property

    ''' <summary>
    ''' Kept as given and also embedded in the connection string built by the constructor.
    ''' </summary>
    Private _pwd As String
    ''' <summary>
    ''' Password utilizzata per la connessione
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ndPwd() As String
        Get
            Return _pwd
        End Get
    End Property
#End Region

    '********************************************************************************************************************************************
    '********************************************************************************************************************************************
    '						New
    '********************************************************************************************************************************************
    '********************************************************************************************************************************************

#Region "new"
    ''' <summary>
    ''' Assigns nothing, so the connection string and names stay Nothing and no table list is
    ''' loaded; tab always fails on an object built this way because it reads the private
    ''' dictionary, which only the public constructor chain fills.
    ''' </summary>
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Crea l'istanza del db
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal istanza As String, ByVal database As String, ByVal user As String, ByVal pwd As String, ByVal minPoolSize As Integer, ByVal maxPoolSize As Integer)
        ' Forwards with MARS switched on, so several readers can be open at once on one
        ' connection.
        Me.New(istanza, database, user, pwd, minPoolSize, maxPoolSize, True)
    End Sub

    ''' <summary>
    ''' Crea l'istanza del db
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal istanza As String, ByVal database As String, ByVal user As String, ByVal pwd As String, ByVal minPoolSize As Integer, ByVal maxPoolSize As Integer, ByVal mars As Boolean)
        _istanza = istanza
        _user = user
        _pwd = pwd
        _databaseName = database

        ' The builder formats and escapes each value, so a password containing a semicolon or
        ' quote still yields a valid connection string; IntegratedSecurity False makes the given
        ' user and password the credentials.
        Dim csb As New SqlConnectionStringBuilder()
        csb.DataSource = istanza
        csb.InitialCatalog = database
        csb.IntegratedSecurity = False
        csb.UserID = user
        csb.Password = pwd
        ' ADO.NET pools by exact connection string, so these pool limits apply to every connection
        ' this object opens.
        csb.MinPoolSize = minPoolSize
        csb.MaxPoolSize = maxPoolSize
        csb.MultipleActiveResultSets = mars
        _StrConnection = csb.ConnectionString
        ' Runs last because it needs _StrConnection; it opens a connection, so constructing throws
        ' when the server cannot be reached or the login fails.
        fnLoadInfoTabelle()
    End Sub

#End Region

    '********************************************************************************************************************************************
    '********************************************************************************************************************************************
    '						Generici
    '********************************************************************************************************************************************
    '********************************************************************************************************************************************

#Region "Generici"
    ''' <summary>
    ''' Restituisce il nome del database
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getDbName() As String
        Return _databaseName
    End Function

    ''' <summary>
    ''' Restituisce il tipo di tabella. Se non è sovrascritto restituisce clsSqlTabl ma è possibile, sovrascrivendo questo metodo, memorizzare le tabelle 
    ''' in sottoclassi che estendono questo tipo
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function getTabType() As System.Type
        ' Called for each table from the base constructor, so an override runs before the derived
        ' class's own field initializers and constructor body and must not rely on them.
        Return GetType(clsSqlTab)
    End Function

    ''' <summary>
    ''' Restituisce la struttura di una tabella
    ''' </summary>
    ''' <param name="sql">Stringa di definizione della query</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getSchemaTable(ByVal sql As String) As DataTable
        ' Same as the two-argument overload with no parameters.
        Return getSchemaTable(sql, Nothing)
    End Function

    ''' <summary>
    ''' Restituisce la struttura di una tabella
    ''' </summary>
    ''' <param name="sql">Stringa di definizione della query</param>
    ''' <param name="lstPar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getSchemaTable(ByVal sql As String, lstPar As Dictionary(Of String, Object)) As DataTable
        ' The connection comes from fnOpenCn and is disposed by the outer Using, while
        ' CloseConnection also closes it when the reader closes.
        Using cn As SqlConnection = fnOpenCn()
            Dim cmd As New SqlCommand(sql, cn)
            If Not IsNothing(lstPar) Then
                For Each p In lstPar
                    ' Each key is used verbatim as the parameter name, so it must match the name
                    ' written in sql; AddWithValue infers the parameter type from the value.
                    cmd.Parameters.AddWithValue(p.Key, p.Value)
                Next
            End If
            ' SchemaOnly asks only for column metadata, so the returned DataTable holds one row
            ' per result column describing its name, type and size, not the query's data rows.
            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.CloseConnection)
                getSchemaTable = rdr.GetSchemaTable()
                rdr.Close()
            End Using
        End Using
    End Function


#End Region

    '********************************************************************************************************************************************
    '********************************************************************************************************************************************
    '						Gestione dello stato della connessione
    '********************************************************************************************************************************************
    '********************************************************************************************************************************************

#Region "Gestione dello stato della connessione"
    ''' <summary>
    ''' Apre la connessione con il db
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fnOpenCn() As SqlConnection
        ' The caller owns the returned open connection and must dispose it; every caller in this
        ' class wraps it in Using.
        Dim Cn As New SqlConnection(_StrConnection)

        Cn.Open()
        ' A trivial query is sent over the freshly opened connection; if that throws, Open is
        ' called again on the same object, and the connection is returned in both cases.
        Try
            _DbConnection.ndExeScalar(Cn, "select 1")
        Catch ex As Exception
            Cn.Open()
        End Try

        Return Cn
    End Function

#End Region

    '********************************************************************************************************************************************
    '********************************************************************************************************************************************
    '						Esecuzione di una query
    '********************************************************************************************************************************************
    '********************************************************************************************************************************************

#Region "Esecuzione di una query"
    ''' <summary>
    ''' Carica il reader ris con l'esecuzione della query sql
    ''' </summary>
    ''' <param name="ris"></param>
    ''' <param name="sql"></param>
    ''' <remarks></remarks>
    Public Sub fnExeReader(ByVal ris As List(Of Object()), ByVal sql As String)
        ' The command has no connection yet; the SqlCommand overload supplies one.
        fnExeReader(ris, New SqlCommand(sql))
    End Sub

    ''' <summary>
    ''' Carica il reader ris con l'esecuzione della query sql
    ''' </summary>
    ''' <param name="sql"></param>
    ''' <remarks></remarks>
    Public Sub fnExeReader(ByVal ris As List(Of Object()), ByVal sql As String, ByVal par As SqlParameter())
        Dim cmd As New SqlCommand(sql)
        If Not IsNothing(par) Then
            ' The SqlParameter objects are added as given, and one instance cannot sit in two
            ' commands' collections, so the same array cannot be passed to another command while
            ' this one holds it.
            cmd.Parameters.AddRange(par)
        End If
        fnExeReader(ris, cmd)
    End Sub


    ''' <summary>
    ''' Appends one Object array per row to ris without clearing it first, so a query with no rows
    ''' leaves ris unchanged and repeated calls accumulate rows.
    ''' </summary>
    Public Sub fnExeReader(ByVal ris As List(Of Object()), ByVal cmd As SqlCommand)
        Using Cn As SqlConnection = fnOpenCn()
            ' Any connection already set on cmd is replaced by a fresh one from fnOpenCn.
            cmd.Connection = Cn
            Using re As SqlDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                Do While re.Read
                    ' Sized per row from FieldCount, e.g. a three-column query gives row(0 To 2);
                    ' GetValues puts DBNull.Value where the column is NULL.
                    Dim row(re.FieldCount - 1) As Object
                    re.GetValues(row)
                    ris.Add(row)
                Loop
                re.Close()
            End Using
        End Using
    End Sub

    Public Function fnExeNonQuery(ByVal qry As String, ByVal t As SqlTransaction) As Integer
        ' t must not be Nothing because its Connection is read; the statement runs inside that
        ' transaction, and the connection stays open for the caller.
        Return fnExeNonQuery(New SqlClient.SqlCommand(qry, t.Connection, t))
    End Function


    '*********************************************************
    '
    '       fnExeNonQuery
    '
    ''' <summary>
    ''' Esegue la qry passata e restituisce il numero di righe interessate
    ''' </summary>
    ''' <param name="qry"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fnExeNonQuery(ByVal qry As String) As Integer
        ' The new command has no connection, so the SqlCommand overload opens one and disposes it
        ' afterwards.
        Return fnExeNonQuery(New SqlClient.SqlCommand(qry))
    End Function

    ''' <summary>
    ''' With no connection on cmd, one is opened for this call only and disposed after
    ''' ExecuteNonQuery returns; otherwise the caller's connection, which must already be open, is
    ''' used and left open. The result is the affected row count, or -1 for statements such as DDL.
    ''' </summary>
    Public Function fnExeNonQuery(ByVal cmd As SqlCommand) As Integer
        If IsNothing(cmd.Connection) Then
            Using cn As SqlConnection = fnOpenCn()
                cmd.Connection = cn
                Return cmd.ExecuteNonQuery()
            End Using
        Else
            Return cmd.ExecuteNonQuery()
        End If
    End Function


    Public Function fnExeScalar(ByVal qry As String, ByVal t As SqlTransaction) As Object
        ' As with the transaction overload of fnExeNonQuery, t must not be Nothing.
        Return fnExeScalar(New SqlClient.SqlCommand(qry, t.Connection, t))
    End Function


    '*********************************************************
    '
    '       fnExeScalar
    '
    ''' <summary>
    ''' Esegue la qry passata e restituisce un valore scalare
    ''' </summary>
    ''' <param name="qry"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fnExeScalar(ByVal qry As String) As Object
        ' Always opens its own connection. The result is the first column of the first row,
        ' Nothing when there are no rows, and DBNull.Value when that cell is NULL.
        Using Cn As SqlConnection = fnOpenCn()
            Dim cmd As New SqlClient.SqlCommand(qry, Cn)
            Return cmd.ExecuteScalar
        End Using
    End Function
    ''' <summary>
    ''' Follows the same connection rule as fnExeNonQuery(SqlCommand).
    ''' </summary>
    Public Function fnExeScalar(ByVal cmd As SqlCommand) As Object
        If IsNothing(cmd.Connection) Then
            Using cn As SqlConnection = fnOpenCn()
                cmd.Connection = cn
                Return cmd.ExecuteScalar()
            End Using
        Else
            Return cmd.ExecuteScalar()
        End If
    End Function

    '*********************************************************
    '
    '       fnExeDT
    '
    ''' <summary>
    ''' Esegue la qry passata e restituisce un datatable
    ''' </summary>
    ''' <param name="qry"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fnExeDT(ByVal qry As String) As DataTable
        Return fnExeDT(New SqlCommand(qry))
    End Function

    Public Function fnExeDT(ByVal qry As String, ByVal t As SqlTransaction) As DataTable
        ' Unlike the other transaction overloads, this one accepts Nothing and then falls back to
        ' a fresh connection.
        If IsNothing(t) Then
            Return fnExeDT(qry)
        Else
            Return fnExeDT(New SqlCommand(qry, t.Connection, t))
        End If
    End Function
    ''' <summary>
    ''' Both branches build the table through _DbCommand.ndExeDT; they differ only in who owns the
    ''' connection, as in fnExeNonQuery.
    ''' </summary>
    Public Function fnExeDT(ByVal cmd As SqlCommand) As DataTable
        If IsNothing(cmd.Connection) Then
            Using cn As SqlConnection = fnOpenCn()
                cmd.Connection = cn
                Return _DbCommand.ndExeDT(cmd)
            End Using
        Else
            Return _DbCommand.ndExeDT(cmd)
        End If
    End Function

    Public Function fnExeDR(ByVal qry As String, ByVal t As SqlTransaction) As DataRow
        ' t must not be Nothing because its Connection is read.
        Return fnExeDR(New SqlClient.SqlCommand(qry, t.Connection, t))
    End Function

    '*********************************************************
    '
    '       fnExeDR
    '
    ''' <summary>
    ''' Esegue la qry passata e restituisce la prima riga del risultato
    ''' </summary>
    ''' <param name="qry"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fnExeDR(ByVal qry As String) As DataRow
        Return fnExeDR(New SqlCommand(qry))
    End Function

    ''' <summary>
    ''' Loads the whole result into a DataTable and keeps only its first row, so a query returning
    ''' many rows still reads them all; the returned DataRow still belongs to that table.
    ''' </summary>
    Public Function fnExeDR(ByVal cmd As SqlCommand) As DataRow
        If IsNothing(cmd.Connection) Then
            Using cn As SqlConnection = fnOpenCn()
                cmd.Connection = cn
                Dim dt As DataTable = _DbCommand.ndExeDT(cmd)
                If dt.Rows.Count > 0 Then
                    Return dt.Rows(0)
                End If
            End Using

        Else
            Dim dt As DataTable = _DbCommand.ndExeDT(cmd)
            If dt.Rows.Count > 0 Then
                Return dt.Rows(0)
            End If
        End If
        ' Reached in either branch when the result had no rows.
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' Drops every view listed in INFORMATION_SCHEMA.VIEWS and recreates each from its stored
    ''' definition inside one transaction. A create that fails, for instance because it depends on a
    ''' view not yet recreated, is retried in a later pass.
    ''' </summary>
    <Obsolete("In teoria sostituita da ndRefreshDefinition ma bisogna verificarlo")>
    Public Sub fnRecreateView()
        Dim dt As DataTable
        ' Read before the transaction starts, on a separate connection: one row per view with its
        ' name and the text OBJECT_DEFINITION returns for the bracket-quoted schema-qualified
        ' name.
        dt = fnExeDT("select table_name, OBJECT_DEFINITION(OBJECT_ID(QUOTENAME(table_schema) + '.' + QUOTENAME(table_name))) as view_definition from INFORMATION_SCHEMA.VIEWS")

        Dim _RecCount As Integer
        Dim Pass_unica As Boolean
        _RecCount = dt.Rows.Count
        ' Pass_unica means the last pass hit a failure, so it both starts the loop and requests
        ' another pass; _RecCount limits the passes to the number of views.
        Pass_unica = True

        Dim lstTabGen As New List(Of String)
        Dim _nomeViewCreaErr As String = ""

        Using cn As SqlConnection = fnOpenCn()
            Dim t As SqlTransaction = cn.BeginTransaction

            'droppa tutte le view
            For i As Integer = 0 To dt.Rows.Count - 1
                Dim dr As DataRow = dt.Rows(i)
                Try
                    ' Drop errors are swallowed. The name is bracket-quoted with any closing
                    ' bracket doubled, and no schema is given.
                    _DbTransaction.ndExeNonQuery(t, "drop view[" & CStr(dr("table_name")).Replace("]", "]]") & "]")
                Catch ex As Exception
                End Try
            Next

            ' Example with views A and B, where A selects from B and A comes first: pass one fails
            ' on A and creates B, pass two creates A, and there is no third pass because
            ' Pass_unica stays False.
            While _RecCount > 0 And Pass_unica = True
                Pass_unica = False

                For i As Integer = 0 To dt.Rows.Count - 1
                    Dim dr As DataRow = dt.Rows(i)
                    If lstTabGen.Contains(dr("table_name")) = False Then
                        Try
                            ' The stored definition text is executed as is; once it succeeds, the
                            ' name is recorded so later passes skip this view.
                            _DbTransaction.ndExeNonQuery(t, dr("view_definition"))
                            lstTabGen.Add(dr("table_name"))
                        Catch ex As Exception
                            Pass_unica = True
                            ' Only the most recent failing name is kept, and it is the one
                            ' reported in the exception.
                            _nomeViewCreaErr = dr("table_name")
                        End Try
                    End If
                Next
                _RecCount = _RecCount - 1
            End While

            ' The counts match only if every view was recreated; otherwise the whole transaction
            ' is rolled back, drops included, before throwing.
            If lstTabGen.Count <> dt.Rows.Count Then
                t.Rollback()
                Throw New Exception("Impossibile creare la vista " & _nomeViewCreaErr)
            Else
                t.Commit()
            End If
        End Using
    End Sub

    '********************************************************************************************************************************************
    '********************************************************************************************************************************************
    '						Metodi per la gestione della struttura
    '********************************************************************************************************************************************
    '********************************************************************************************************************************************

#Region "Metodi per la gestione della struttura"
    '05/04/2010
    Public Sub ndRefreshDefinition(cn As SqlConnection, objType As _SqlConnection.enSqlObjType)
        ' Passes the caller's connection on to _SqlConnection.ndRefreshDefinition; this class
        ' neither opens nor closes it.
        _SqlConnection.ndRefreshDefinition(cn, objType)
    End Sub
#End Region

    '********************************************************************************************************************************************
    '********************************************************************************************************************************************
    '						tabelle dello schema
    '********************************************************************************************************************************************
    '********************************************************************************************************************************************

#Region "tabelle dello schema"
    Private Sub fnLoadInfoTabelle()
        ' Each call builds a new dictionary, and the ndGen comparer decides when two names count
        ' as the same key.
        _LstTab = New Dictionary(Of String, clsSqlTab)(New ndGen.clsCaseInsensitiveEqualityComparer)
        ' Leggo le tabelle esistenti 
        Using Cn As New SqlConnection(_StrConnection)
            ' Opened directly with the connection string rather than through fnOpenCn.
            Cn.Open()
            ' Lists only base tables, without schema, so views never enter the list and tab throws
            ' for a view name.
            Dim cmd As New SqlCommand("select Table_Name from Information_Schema.Tables where Table_Type='BASE TABLE'", Cn)
            Dim rdr As SqlDataReader = cmd.ExecuteReader(CommandBehavior.SingleResult Or CommandBehavior.CloseConnection)
            While rdr.Read
                Dim Nome As String
                Nome = rdr.GetString(0)
                ' Activator needs the type from getTabType to have a public constructor taking the
                ' table name and this object, and the instance must be a clsSqlTab; otherwise this
                ' throws. A name the comparer finds already present, such as one table name in two
                ' schemas, is kept once.
                If Not _LstTab.ContainsKey(Nome) Then
                    _LstTab.Add(Nome, Activator.CreateInstance(getTabType(), {Nome, Me}))
                End If
            End While
            rdr.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Specifica la tabella richiesta
    ''' </summary>
    ''' <param name="nomeTabella"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' La tabella deve essere presente nell'elenco delle tabelle caricate dal database.</remarks>
    Default Public ReadOnly Property tab(ByVal nomeTabella As String) As clsSqlTab
        Get
            ' A name missing from the dictionary throws KeyNotFoundException. Reads the private
            ' field directly, not the Overridable lstTab.
            Return _LstTab(nomeTabella)
        End Get
    End Property

    ''' <summary>
    ''' Restituisce l'elenco delle tabelle memorizzate nel database
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property lstTab() As Dictionary(Of String, clsSqlTab)
        Get
            ' Returns the live dictionary, not a copy, so a caller adding or removing entries
            ' changes what tab and the command builders find.
            Return _LstTab
        End Get
    End Property
#End Region

    '********************************************************************************************************************************************
    '********************************************************************************************************************************************
    '						Gestione dei tipi
    '********************************************************************************************************************************************
    '********************************************************************************************************************************************

#Region "Gestione dei tipi"
    ''' <summary>
    ''' Restituisce il tipo di sql use futuristicamente per questo db
    ''' </summary>
    ''' <param name="tipo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function fnSqlDbType(ByVal tipo As String) As SqlDbType
        ' Matching uses ToLower, so "NVarChar" and "nvarchar" give the same result. A Nothing
        ' argument throws NullReferenceException, while names with a length such as "varchar(50)"
        ' or unlisted names such as "uniqueidentifier" or "datetime2" reach the Else branch and
        ' throw.
        Select Case tipo.ToLower
            Case "bit"                                  ' 0 or 1.
                Return SqlDbType.Bit
            Case "tinyint"                              ' 0 through 255.
                Return SqlDbType.TinyInt
            Case "smallint"                             '-32,768 through 32,767.
                Return SqlDbType.SmallInt
            Case "int"                                  '-2,147,483,648 through 2,147,483,647.
                Return SqlDbType.Int
            Case "bigint"                               '-9,223,372,036,854,775,808 through 9,223,372,036,854,775,807.
                Return SqlDbType.BigInt
            Case "real"                                 '-3.402823E+38 through -1.401298E-45 for negative values and 1.401298E-45 through 3.402823E+38 for positive values.
                Return SqlDbType.Real
            Case "float"                                '-1.79769313486232E+308 through -4.94065645841247E-324 for negative values and 4.94065645841247E-324 through 1.79769313486232E+308 for positive values.
                Return SqlDbType.Float
            Case "smallmoney"                           '-214,748.3648 through 214,748.3647.
                Return SqlDbType.SmallMoney
            Case "money"                                '-922,337,203,685,477.5808 through 922,337,203,685,477.5807.
                Return SqlDbType.Money
            Case "numeric", "decimal"                                     ' -10^38 -1 through 10^38 -1.
                Return SqlDbType.Decimal
            Case "smalldatetime"                        ' January 1, 1900, through June 6, 2079.
                Return SqlDbType.SmallDateTime
            Case "datetime"                             ' January 1, 1753, through December 31, 9999.
                Return SqlDbType.DateTime
            Case "date"                                 ' January 1, 0001, through December 31, 9999.
                Return SqlDbType.Date
            Case "time"                                      ' 00:00:00 through 23:59:59.9999999.
                Return SqlDbType.Time

            Case "char"                                 ' Fixed-length, maximum of 8,000 characters.
                Return SqlDbType.Char
            Case "varchar"                              'Variable-length, maximum of 8,000 characters.
                Return SqlDbType.VarChar
            Case "text"                                 'Variable-length, maximum size of 2,147,483,647 characters.
                Return SqlDbType.Text
            Case "nchar"                                'Fixed-length, maximum of 4,000 characters.
                Return SqlDbType.NChar
            Case "nvarchar"                             ' Variable-length, maximum of 4,000 characters.
                Return SqlDbType.NVarChar
            Case "ntext"                                ' Variable-length, maximum size of 2,147,483,647 characters.
                Return SqlDbType.NText
            ' timestamp shares the Binary mapping with binary.
            Case "binary", "timestamp"                                  ' Fixed-length, maximum of 8,000 bytes.
                Return SqlDbType.Binary
            Case "varbinary"                            'Variable-length, maximum of 8,000 bytes.
                Return SqlDbType.VarBinary
            Case "image"                                ' Variable-length, maximum size of 2,147,483,647 bytes.
                Return SqlDbType.Image
            Case Else
                Throw New Exception("Parametro tipoFrom in sqlTypeFromSqlType non valido")
        End Select
    End Function

    ''' <summary>
    ''' Called by fnAggiungiParametriSql for every saved DataRow column, so a column whose DataType
    ''' is not listed here makes the row-based insert and update builders throw.
    ''' </summary>
    Public Shared Function fnSqlDbType(ByVal tipo As Type) As SqlDbType

        ' Types are compared exactly, so Nullable(Of T), Char, Guid and DateTimeOffset all throw.
        ' String maps to NVarChar, and Byte() maps to Image.
        If tipo Is GetType(Boolean) Then
            Return SqlDbType.Bit
        ElseIf tipo Is GetType(Byte) Then
            Return SqlDbType.TinyInt
        ElseIf tipo Is GetType(Int16) Then
            Return SqlDbType.SmallInt
        ElseIf tipo Is GetType(Int32) Then
            Return SqlDbType.Int
        ElseIf tipo Is GetType(Int64) Then
            Return SqlDbType.BigInt
        ElseIf tipo Is GetType(Single) Then
            Return SqlDbType.Real
        ElseIf tipo Is GetType(Double) Then
            Return SqlDbType.Float
        ElseIf tipo Is GetType(Decimal) Then
            Return SqlDbType.Decimal
        ElseIf tipo Is GetType(DateTime) Then
            Return SqlDbType.DateTime
        ElseIf tipo Is GetType(String) Then
            Return SqlDbType.NVarChar
        ElseIf tipo Is GetType(Byte()) Then
            Return SqlDbType.Image
        ElseIf tipo Is GetType(TimeSpan) Then
            Return SqlDbType.Time
        Else
            Throw New Exception("Parametro tipo in fnSqlDbType non valido")
        End If
    End Function
#End Region

    '********************************************************************************************************************************************
    '********************************************************************************************************************************************
    '						Metodi utili per la gestione degli oggetti
    '********************************************************************************************************************************************
    '********************************************************************************************************************************************

#Region "Metodi utili per la gestione degli oggetti"
    ''' <summary>
    ''' Crea il comando per la gestione dell'inserimento di una nuova tabella
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="values"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getCmdInsert(ByVal tableName As String, values As Dictionary(Of String, Object), ByVal ParamArray colDaEscludere() As String) As SqlCommand
        ' Connection and transaction are left unset, so the caller can pass the result to
        ' fnExeNonQuery(SqlCommand) or attach a transaction first.
        Dim cmd As New SqlCommand
        ' Reads through the Overridable lstTab; a tableName missing from that dictionary throws.
        Dim tab As clsSqlTab = lstTab(tableName)
        Dim lstCampi As Dictionary(Of String, clsSqlTab.clsField) = tab.lstCampi
        Dim campiString As New StringBuilder(250)
        Dim parString As New StringBuilder(250)

        For Each value In values
            ' Keys that are not fields of the table, and excluded names, are dropped silently.
            ' Example: values {Nome:"x", Eta:3, Foo:1} on a table with fields Nome and Eta give
            ' "Insert Into T (Nome, Eta) Values (@Nome, @Eta)".
            If lstCampi.ContainsKey(value.Key) AndAlso Not _string.ndIsInList(value.Key, colDaEscludere) Then
                If campiString.Length = 0 Then
                    campiString.Append(value.Key)
                    parString.Append("@" + value.Key)
                Else
                    campiString.Append(", " + value.Key)
                    parString.Append(", @" + value.Key)
                End If
                ' The parameter type comes from the table's field definition, not from the value,
                ' and the key is written verbatim both as the column name and in the parameter
                ' name.
                cmd.Parameters.Add("@" + value.Key, lstCampi(value.Key).dataType).Value = value.Value
            End If
        Next

        ' tableName and the keys are concatenated unquoted; if no key passed the filter, both
        ' lists are empty.
        cmd.CommandText = "Insert Into " + tableName + " (" + campiString.ToString + ")" + " Values (" + parString.ToString & ")"
        Return cmd
    End Function

    Public Shared Sub fnCmdInsert(ByVal cmdInsert As SqlCommand, dr As DataRow, ByVal ParamArray colDaEscludere() As String)
        ' The row's DataTable.TableName becomes the destination, so the DataTable must carry the
        ' database table's name.
        fnCmdInsert(cmdInsert, dr.Table.TableName, dr, colDaEscludere)
    End Sub

    Public Shared Sub fnCmdInsert(ByVal cmdInsert As SqlCommand, tabDest As String, dr As DataRow, ByVal ParamArray colDaEscludere() As String)
        Dim campiString As String
        Dim parString As String

        ' The column list, the parameter list and the parameters all come from the same columns
        ' with the same exclusion and _notSave_ filters, so they line up position by position.
        campiString = fnGeneraStringaCampi(dr, colDaEscludere)
        parString = fnGeneraStringaParametri(dr, colDaEscludere)

        ' Parameters are appended to those cmdInsert already holds, so a command reused for
        ' another row needs its Parameters cleared first.
        fnAggiungiParametriSql(cmdInsert, dr, colDaEscludere)
        cmdInsert.CommandText = "Insert Into " & tabDest & " (" & campiString & ") Values (" & parString & ")"
    End Sub

    Public Function getCmdUpdate(ByVal tableName As String, ByVal key As String, values As Dictionary(Of String, Object), ByVal ParamArray colDaEscludere() As String) As SqlCommand
        Dim cmd As New SqlCommand
        Dim tab As clsSqlTab = lstTab(tableName)
        Dim lstCampi As Dictionary(Of String, clsSqlTab.clsField) = tab.lstCampi
        Dim campiString As New StringBuilder(250)

        For Each value In values
            If lstCampi.ContainsKey(value.Key) AndAlso Not _string.ndIsInList(value.Key, colDaEscludere) Then
                ' The key column gets a parameter but no SET entry, compared case-insensitively.
                ' Example: values {id:5, nome:"a"} with key "id" give "Update T set nome=@nome
                ' where id=@id".
                If Not value.Key.Equals(key, StringComparison.OrdinalIgnoreCase) Then
                    If campiString.Length = 0 Then
                        campiString.Append(value.Key + "=@" + value.Key)
                    Else
                        campiString.Append(", " + value.Key + "=@" + value.Key)
                    End If
                End If

                cmd.Parameters.Add("@" + value.Key, lstCampi(value.Key).dataType).Value = value.Value
            End If
        Next

        ' The WHERE clause compares the key column with its parameter, which exists only when
        ' values holds an entry for key that passes the filters above.
        cmd.CommandText = "Update " + tableName + " set " + campiString.ToString + " where " + key + "=@" + key
        Return cmd
    End Function

    Public Shared Sub fnCmdUpdate(ByVal cmdDaModificare As SqlCommand, ByVal dr As DataRow)
        ' Uses "id" as the key column and the row's table name as the target, with no excluded
        ' columns.
        fnCmdUpdate(cmdDaModificare, dr.Table.TableName, "id", dr)
    End Sub

    Public Shared Sub fnCmdUpdate(ByVal cmdDaModificare As DbCommand, chiave As String, ByVal dr As DataRow, ByVal ParamArray colDaEscludere() As String)
        ' cmdDaModificare must be a SqlCommand at run time, because it is passed on to the
        ' SqlCommand overload.
        fnCmdUpdate(cmdDaModificare, dr.Table.TableName, chiave, dr, colDaEscludere)
    End Sub

    Public Shared Sub fnCmdUpdate(ByVal cmdDaModificare As SqlCommand, tabDest As String, chiave As String, ByVal dr As DataRow, ByVal ParamArray colDaEscludere() As String)
        Dim campiString As String

        ' The SET list leaves out the key, but the parameters added next include it, so @chiave
        ' exists for the WHERE clause as long as the key column is in the row and not excluded.
        campiString = fnGeneraStringaCampiUpdate(dr, chiave, colDaEscludere)

        fnAggiungiParametriSql(cmdDaModificare, dr, colDaEscludere)
        cmdDaModificare.CommandText = "Update " & tabDest & " set " & campiString & " where " & chiave & "=@" & chiave
    End Sub
#End Region

    '********************************************************************************************************************************************
    '********************************************************************************************************************************************
    '						Elaborazione di stringhe di comando 
    '********************************************************************************************************************************************
    '********************************************************************************************************************************************

#Region "Elaborazione di stringhe di comando"


    ''' <summary>
    ''' Example: columns Nome, _notSave_tmp and Eta with nothing excluded give "Nome, Eta".
    ''' </summary>
    Private Shared Function fnGeneraStringaCampi(ByVal dr As DataRow, ByVal ParamArray colDaEscludere() As String) As String
        Dim lstCampi As DataColumnCollection = dr.Table.Columns
        'costruisce le stringhe campi, parametri e update che serviranno per condurre l'insert.
        If lstCampi.Count = 0 Then
            Return ""
        End If

        Dim campiString As New StringBuilder(150)


        For i As Integer = 0 To lstCampi.Count - 1
            If _string.ndIsInList(lstCampi(i).ColumnName, colDaEscludere) = False Then
                If lstCampi(i).ColumnName.StartsWith("_notSave_", StringComparison.OrdinalIgnoreCase) = False Then
                    campiString.Append(lstCampi(i).ColumnName)
                    campiString.Append(", ")
                End If
            End If
        Next
        'elimina l'ultima virgola
        With campiString
            ' Removes the final ", ". At least one column must pass the filters, because with none
            ' the length would become -2 and the StringBuilder throws.
            .Length = .Length - 2
        End With

        Return campiString.ToString
    End Function

    Private Shared Function fnGeneraStringaParametri(ByVal dr As DataRow, ByVal ParamArray colDaEscludere() As String) As String
        Dim lstCampi As DataColumnCollection = dr.Table.Columns
        'costruisce le stringhe campi, parametri e update che serviranno per condurre l'insert.
        If lstCampi.Count = 0 Then
            Return ""
        End If

        Dim parString As New StringBuilder(150)


        For i As Integer = 0 To lstCampi.Count - 1
            If _string.ndIsInList(lstCampi(i).ColumnName, colDaEscludere) = False Then
                If lstCampi(i).ColumnName.StartsWith("_notSave_", StringComparison.OrdinalIgnoreCase) = False Then
                    parString.Append("@")
                    parString.Append(lstCampi(i).ColumnName)
                    parString.Append(", ")
                End If
            End If
        Next
        'elimina l'ultima virgola
        With parString
            ' Needs at least one kept column, as in fnGeneraStringaCampi.
            .Length = .Length - 2
        End With

        Return parString.ToString
    End Function


    ''' <summary>
    ''' Adds one parameter per column that passes the exclusion and _notSave_ filters; the update
    ''' key is not filtered out here, which is where the WHERE clause's parameter comes from.
    ''' </summary>
    Private Shared Sub fnAggiungiParametriSql(ByVal cmd As SqlCommand, ByVal dr As DataRow, ByVal ParamArray lstColDaEscludere() As String)
        Dim lstCampi As DataColumnCollection = dr.Table.Columns

        'insersce i parammetri che saranno utilizzati dai campi di ADONET
        Dim prSql As SqlParameter
        For i As Integer = 0 To lstCampi.Count - 1
            If Not _string.ndIsInList(lstCampi(i).ColumnName, lstColDaEscludere) Then
                If Not lstCampi(i).ColumnName.StartsWith("_notSave_", StringComparison.OrdinalIgnoreCase) Then
                    prSql = New SqlParameter
                    prSql.ParameterName = "@" & lstCampi(i).ColumnName
                    ' The type comes from the column's DataType through fnSqlDbType, e.g. Int32
                    ' gives Int and String gives NVarChar; the value is the row's current value,
                    ' DBNull.Value for an empty cell.
                    prSql.SqlDbType = fnSqlDbType(dr.Table.Columns(i).DataType)
                    prSql.Value = dr(i)
                    cmd.Parameters.Add(prSql)
                End If
            End If
        Next
    End Sub

    Private Shared Function fnGeneraStringaCampiUpdate(ByVal dr As DataRow, chiave As String, ByVal ParamArray lstColDaEscludere() As String) As String
        Dim lstCampi As DataColumnCollection = dr.Table.Columns


        'costruisce le stringhe campi, parametri e update che serviranno per condurre l'update.
        If lstCampi.Count = 0 Then
            Return ""
        End If

        Dim resStr As New StringBuilder(250)

        ' The key is checked before the other filters. A row whose only saved column is the key
        ' leaves nothing to trim, and the Length step below then throws.
        For i As Integer = 0 To lstCampi.Count - 1
            If lstCampi(i).ColumnName.Equals(chiave, StringComparison.OrdinalIgnoreCase) = False Then
                If Not _string.ndIsInList(lstCampi(i).ColumnName, lstColDaEscludere) Then
                    If lstCampi(i).ColumnName.StartsWith("_notSave_", StringComparison.OrdinalIgnoreCase) = False Then
                        resStr.Append(lstCampi(i).ColumnName)
                        resStr.Append("=@")
                        resStr.Append(lstCampi(i).ColumnName)
                        resStr.Append(", ")
                    End If
                End If
            End If
        Next
        'elimina l'ultima virgola
        resStr.Length = resStr.Length - 2
        Return resStr.ToString
    End Function

#End Region

End Class

End Namespace
