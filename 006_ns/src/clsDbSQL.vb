' Wraps SQL Server access on top of the generic clsDb base. Its constructors build or accept a
' connection string, record the database name and create a clsInfoSql that loads table and column
' metadata through the ADO.NET GetSchema collections. The nested clsInfoTableSql and
' clsInfoFieldSql expose that metadata with SQL Server types, and each field resolves its
' SqlDbType lazily from the data types listed by the info object. clsCmdInsert turns a table's
' field list into a parameterized INSERT and fills its parameters from DataRow columns by name.
' clsSystemView queries sys.all_columns joined to sys.all_objects, and clsSmo, created on first
' use, scripts tables and views through SQL Server Management Objects.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Data.SqlDbType
Imports System.Collections.Generic


''' <summary>
''' Classe per accedere alla base dati sqlserver.
''' </summary>
Public Class clsDbSql
    Inherits clsDb(Of SqlConnection, SqlTransaction, SqlCommand, SqlParameter)

    ''' <summary>
    ''' Connection string used by every ndOpenCn call, and read directly by clsSmo to build its
    ''' ServerConnection.
    ''' </summary>
    Protected _StrConnection As String
    ''' <summary>Nome del database in uso es: newdocsdati</summary>
    Protected _databaseName As String

    ''' <summary>
    ''' SQL Server authentication: the builder assembles the string, and MARS is switched on so
    ''' several readers can be open on one connection at once.
    ''' </summary>
    Public Sub New(ByVal istanza As String, ByVal database As String, ByVal user As String, ByVal pwd As String, ByVal minPoolSize As Integer, ByVal maxPoolSize As Integer)
        Dim csb As New SqlConnectionStringBuilder With {.DataSource = istanza, .InitialCatalog = database, .IntegratedSecurity = False, .UserID = user,
            .Password = pwd, .MinPoolSize = minPoolSize, .MaxPoolSize = maxPoolSize, .MultipleActiveResultSets = True}
        _StrConnection = csb.ConnectionString
        _databaseName = database
        ' The info object is created only after the connection string and database name are set,
        ' because its load methods open connections through ndOpenCn.
        _info = New clsInfoSql(Me)
    End Sub

    Public Sub New(ByVal istanza As String, ByVal database As String, ByVal minPoolSize As Integer, ByVal maxPoolSize As Integer)
        ' Windows authentication, with values concatenated as given; for example istanza "srv",
        ' database "db", pools 1 and 10 give Server=srv;Database=db;Trusted_Connection=True;Min
        ' Pool Size=1;Max Pool Size=10;MultipleActiveResultSets=true;
        _StrConnection = "Server=" & istanza & ";Database=" & database & ";Trusted_Connection=True;Min Pool Size=" & minPoolSize & ";Max Pool Size=" & maxPoolSize & ";MultipleActiveResultSets=true;"
        _databaseName = database
        _info = New clsInfoSql(Me)
    End Sub

    Public Sub New(ByVal connectionString As String)
        _StrConnection = connectionString
        ' The name is the text between "Initial Catalog=" and the next ";", and an empty result is
        ' rejected below, so a string that names the database with another key fails here.
        _databaseName = _string.ndSubstring(connectionString, "Initial Catalog=", ";", False)
        If _databaseName = "" Then Throw New Exception("Nella stringa di connessione è obbligatorio specificare il parametro 'Initial Catalog'")
        _info = New clsInfoSql(Me)
    End Sub

    ''' <summary>
    ''' Each call returns a new connection that is already open; the caller owns it and must dispose
    ''' it, as the Using blocks in this class do.
    ''' </summary>
    Public Overrides Function ndOpenCn() As SqlConnection
        ndOpenCn = New System.Data.SqlClient.SqlConnection(_StrConnection)
        ndOpenCn.Open()
    End Function

    ''' <summary>
    ''' Funzione che ritorna un progressivo incrementale.
    ''' Ridefinita nelle classi che ereditano da clsDbSQL
    ''' </summary>
    Public Function ndNewId() As Long
        ' Asks for a range of one id.
        Return ndNewId(1)
    End Function

    ''' <summary>
    ''' Funzione che ritorna un progressivo incrementale partendo da 1.
    ''' Ridefinita nelle classi che ereditano da clsDbSQL
    ''' </summary>
    Public Overridable Function ndNewId(ByVal range As Integer) As Long
        ' The base version always throws, so subclasses must override this ranged overload; the
        ' parameterless overload reaches the override through this overridable call.
        Throw New Exception("La funzione ndNewId deve essere ridefinita nella classe che eredita da clsDbSql")
    End Function

    Sub ndRefreshDefinition(ByVal cn As SqlConnection, ByVal objType As _SqlConnection.enSqlObjType)
        _SqlConnection.ndRefreshDefinition(cn, objType)
    End Sub

    Public ReadOnly Property ndDatabaseName() As String
        Get
            Return _databaseName
        End Get
    End Property

    ''' <summary>
    ''' Shadows only to narrow the base result to clsInfoTableSql through an implicit conversion.
    ''' </summary>
    Default Public Shadows ReadOnly Property ndItem(ByVal tableName As String) As clsInfoTableSql
        Get
            Return MyBase.ndItem(tableName)
        End Get
    End Property

    Public Shadows ReadOnly Property ndInfo() As clsInfoSql
        Get
            Return MyBase.ndInfo
        End Get
    End Property

    Public ReadOnly Property ndSmo() As clsSmo
        Get
            ' Created on first access and then cached; its constructor builds the SMO server
            ' object from this connection string.
            If IsNothing(_smo) Then _smo = New clsSmo(Me)
            Return _smo
        End Get


    End Property
    Private _smo As clsSmo


    ''' <summary>
    ''' Oggetto che definisce il campo di una tabella Sql
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class clsInfoFieldSql
        Inherits clsDb(Of SqlConnection, SqlTransaction, SqlCommand, SqlParameter).clsInfoTable.clsInfoField

        ''' <summary>
        ''' The provider type is the DATA_TYPE text read from the columns schema, for example
        ''' "varchar".
        ''' </summary>
        Public Sub New(ByVal table As clsInfoTableSql, ByVal colName As String, ByVal defaultVal As Object, ByVal ordinal As Integer, ByVal nullable As Boolean,
                       ByVal precision As Integer, ByVal scale As Integer, ByVal maxLength As Integer, ByVal providerType As String)
            MyBase.New(table, colName, defaultVal, ordinal, nullable, precision, scale, maxLength, providerType)
        End Sub

        ''' <summary>Il tipo così come è stato definito in sqlserver (varchar,int...)</summary>
        Public Shadows ReadOnly Property ndProviderType() As String
            Get
                Return MyBase.ndProviderType
            End Get

        End Property

        Public ReadOnly Property ndSqlDbType As SqlDbType
            Get
                ' -1 marks "not resolved yet". The getter scans the database's data type list,
                ' takes the first entry whose name equals ndProviderType, and throws if none
                ' matches, leaving -1 so the next access searches again.
                If _sqlDbType = -1 Then
                    Dim dt() As ndDb.iDb(Of SqlConnection, SqlTransaction, SqlCommand, SqlParameter).iInfoDataType = ndTable.ndDb.ndInfo.ndDataTypes
                    For i As Integer = 0 To dt.Length - 1
                        If dt(i).ndName = ndProviderType Then
                            _sqlDbType = dt(i).ndProviderDbType
                            Exit For
                        End If
                    Next
                    If _sqlDbType = -1 Then Throw New Exception("Tipo non trovato")
                End If
                Return _sqlDbType
            End Get
        End Property
        ''' <summary>
        ''' -1 is not a SqlDbType member (its members start at 0), so it cannot be mistaken for a
        ''' resolved type.
        ''' </summary>
        Private _sqlDbType As SqlDbType = -1

        Public Function ndGetTypeCategory() As ndEnum.enTypeCategory
            ' Reading ndSqlDbType forces the type lookup, so this call can throw "Tipo non
            ' trovato" as well.
            Return _enumSpecifici.ndGetTypeCategory(ndSqlDbType)
        End Function
    End Class

    ''' <summary>
    ''' Oggetto che definisce una tabella sql
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class clsInfoTableSql
        Inherits clsDb(Of SqlConnection, SqlTransaction, SqlCommand, SqlParameter).clsInfoTable

        Public Sub New(ByVal name As String, ByVal db As clsDbSql)
            MyBase.New(name, db)
        End Sub

        Public Shadows ReadOnly Property ndFields As clsInfoFieldSql()
            Get
                Return MyBase.ndFields
            End Get
        End Property

        Default Public Shadows ReadOnly Property ndField(ByVal fieldName As String) As clsInfoFieldSql
            Get
                Return MyBase.ndField(fieldName)
            End Get
        End Property

        ''' <summary>Ritorna un oggetto per effettuare un insert dei dati su questa classe</summary>
        Public ReadOnly Property ndGetCmdInsert(ByVal ParamArray colDaEscludere As String()) As clsCmdInsert
            Get
                Return New clsCmdInsert(Me, colDaEscludere)
            End Get
        End Property

        ''' <summary>Ritorna un oggetto per effettuare un insert dei dati su un'altra tabella avente stesso numero di campi di questa
        ''' e stessi tipi delle colonne</summary>
        Public ReadOnly Property ndGetCmdInsertToTable(ByVal tableNameForInsert As String, ByVal ParamArray colDaEscludere As String()) As clsCmdInsert
            Get
                ' Column names and types come from this table, while the statement targets
                ' tableNameForInsert.
                Return New clsCmdInsert(tableNameForInsert, Me, colDaEscludere)
            End Get
        End Property

        ''' <summary>
        ''' Oggetto che gestisce un comando d'insert
        ''' </summary>
        Public Class clsCmdInsert

            Public Sub New(ByVal table As clsInfoTableSql, ByVal ParamArray colDaEscludere As String())
                Me.New("", table, colDaEscludere)
            End Sub

            Public Sub New(ByVal tableNameForInsert As String, ByVal table As clsInfoTableSql, ByVal ParamArray colDaEscludere As String())
                _table = table
                _cmd = New SqlCommand
                Dim cols As New StringBuilder(250)
                Dim vals As New StringBuilder(250)
                For Each col As clsInfoFieldSql In table.ndFields
                    If Not _string.ndIsInList(col.ndColName, colDaEscludere) Then
                        If cols.Length = 0 Then
                            cols.Append(col.ndColName)
                            vals.Append("@" & col.ndColName)
                        Else
                            cols.Append(", " & col.ndColName)
                            vals.Append(", @" & col.ndColName)
                        End If
                        ' The parameter type comes from ndSqlDbType, so a column whose provider
                        ' type is unknown makes the constructor throw.
                        _cmd.Parameters.Add("@" & col.ndColName, col.ndSqlDbType)
                    End If
                Next
                ' An empty target name means insert into this table itself.
                If tableNameForInsert = "" Then tableNameForInsert = _table.ndName
                _cmd.CommandText = "Insert Into " & tableNameForInsert & " (" & cols.ToString & ") Values (" & vals.ToString & ")"
            End Sub

            ''' <summary>
            ''' Every column of the row's DataTable must have a parameter of the same name,
            ''' otherwise the Parameters lookup throws; parameters with no matching row column keep
            ''' the value from the previous call.
            ''' </summary>
            Public Function ndExeNonQuery(ByVal dr As DataRow) As Object
                For i As Integer = 0 To dr.Table.Columns.Count - 1
                    Dim colName As String = dr.Table.Columns(i).ColumnName
                    _cmd.Parameters("@" & colName).Value = dr(colName)
                Next
                ' With no connection assigned, a temporary one is opened for this call and
                ' detached in Finally, so later calls open their own instead of keeping a disposed
                ' one.
                If IsNothing(_cmd.Connection) Then
                    Using cn As SqlConnection = _table.ndDb.ndOpenCn
                        _cmd.Connection = cn
                        Try
                            Return _DbCommand.ndExeNonQuery(_cmd)
                        Finally
                            _cmd.Connection = Nothing
                        End Try
                    End Using
                Else
                    Return _DbCommand.ndExeNonQuery(_cmd)
                End If
            End Function

            ''' <summary>
            ''' The connection stays assigned after the call, so later ndExeNonQuery(dr) calls reuse
            ''' it instead of opening one.
            ''' </summary>
            Public Function ndExeNonQuery(ByVal cn As SqlConnection, ByVal dr As DataRow) As Object
                _cmd.Connection = cn
                Return ndExeNonQuery(dr)
            End Function

            Public Function ndExeNonQuery(ByVal t As SqlTransaction, ByVal dr As DataRow) As Object
                ' The command gets both the transaction and that transaction's connection, as
                ' SqlCommand requires them to match; both remain set for later calls.
                _cmd.Connection = t.Connection
                _cmd.Transaction = t
                Return ndExeNonQuery(dr)
            End Function

            ''' <summary>
            ''' One command object is reused for every row, so parameter values carry over between
            ''' calls.
            ''' </summary>
            Private _cmd As SqlCommand
            Private _table As clsInfoTableSql
        End Class
    End Class

    ''' <summary>
    ''' Classi che forniscono delle informazioni del database
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class clsInfoSql
        Inherits clsDb(Of SqlConnection, SqlTransaction, SqlCommand, SqlParameter).clsInfo

        Public Sub New(ByVal db As clsDbSql)
            MyBase.New(db)
        End Sub

        ''' <summary>
        ''' Carica le table
        ''' </summary>
        Public Overrides Sub ndLoadTablesInfo()
            Dim res As DataTable
            ' Restriction slots are catalog, schema, table name and table type; "BASE TABLE"
            ' leaves views out.
            Dim restrictions() As String = New String() {Nothing, Nothing, Nothing, "BASE TABLE"}
            Using cn As SqlConnection = ndDb.ndOpenCn
                res = cn.GetSchema("tables", restrictions)
            End Using

            ' With zero rows, ReDim to -1 gives an empty array.
            ReDim _tables(res.Rows.Count - 1)
            For i As Integer = 0 To res.Rows.Count - 1
                Dim r As DataRow = res.Rows(i)
                ' Only the name is kept, so tables with the same name in different schemas become
                ' separate entries with the same name.
                _tables(i) = New clsInfoTableSql(r("table_name"), ndDb)
            Next
        End Sub

        ''' <summary>
        ''' Carica l'elenco dei campi di tutte le table, oppure, se passato il nome della table, dei campi di quella table
        ''' </summary>
        Public Overrides Sub ndLoadFieldsInfo(Optional ByVal tableName As String = "")
            Dim res As DataTable
            Dim restrictions() As String
            ' The third slot restricts the columns to a single table name.
            If tableName = "" Then
                restrictions = New String() {Nothing, Nothing, Nothing, Nothing}
            Else
                restrictions = New String() {Nothing, Nothing, tableName, Nothing}
            End If
            Dim tbls As clsInfoTableSql() = ndTables

            ' When loading every table, only names already in ndTables (base tables) are kept, so
            ' view columns from the columns collection are skipped.
            Dim tablesNameSet As HashSet(Of String) = Nothing
            If tableName = "" Then
                tablesNameSet = New HashSet(Of String)
                For Each tbl As clsInfoTableSql In tbls
                    tablesNameSet.Add(tbl.ndName)
                Next
            End If

            Using cn As SqlConnection = ndDb.ndOpenCn
                res = cn.GetSchema("columns", restrictions)
            End Using

            Dim curTableName As String = ""
            Dim curTbl As clsInfoTableSql = Nothing
            ' Keys are compared without regard to case through the supplied comparer.
            Dim dictTablesFields As New Dictionary(Of String, List(Of clsInfoFieldSql))(New ndGen.clsCaseInsensitiveEqualityComparer)
            For Each row As DataRow In res.Rows
                Dim tblName As String = row("table_name")
                If Not IsNothing(tablesNameSet) AndAlso Not tablesNameSet.Contains(tblName) Then
                    Continue For
                End If
                ' Grouping expects each table's rows to arrive together: a table name seen again
                ' after a different one would make Add throw on the duplicate key.
                If tblName <> curTableName Then
                    curTableName = tblName
                    dictTablesFields.Add(tblName, New List(Of clsInfoFieldSql))
                    ' Goes through the default ndTable property to fetch the table object that
                    ' owns these fields.
                    curTbl = Me(tblName)
                End If

                ' Any value other than "NO" counts as nullable.
                Dim nullable As Boolean = IIf(row("IS_NULLABLE") = "NO", False, True)
                ' Missing precision, scale or maximum length become -1 through nvl, so a varchar
                ' has precision -1 and an int has maximum length -1.
                dictTablesFields(curTableName).Add(New clsInfoFieldSql(curTbl,
                                                                       row!COLUMN_NAME,
                                                                       row!COLUMN_DEFAULT,
                                                                       row!ORDINAL_POSITION,
                                                                       nullable,
                                                           _object.nvl(row!NUMERIC_PRECISION, -1),
                                                           _object.nvl(row("NUMERIC_SCALE"), -1),
                                                           _object.nvl(row("CHARACTER_MAXIMUM_LENGTH"), -1),
                                                           row!DATA_TYPE)
                                                   )
            Next

            ' Each loaded table's field array is replaced as a whole; tables that returned no
            ' column rows keep their previous fields.
            For Each coppia As KeyValuePair(Of String, List(Of clsInfoFieldSql)) In dictTablesFields
                Me(coppia.Key)._fields = coppia.Value.ToArray
            Next
        End Sub

        ''' <summary>
        ''' Ritorna tutte le table del database, gestendo una cache delle informazioni
        ''' </summary>
        Public Shadows ReadOnly Property ndTables As clsInfoTableSql()
            Get
                Return MyBase.ndTables
            End Get
        End Property

        Default Public Shadows ReadOnly Property ndTable(ByVal tableName As String) As clsInfoTableSql
            Get
                Return MyBase.ndTable(tableName)
            End Get
        End Property

        Public ReadOnly Property ndSystemView() As clsSystemView
            Get
                ' Created on first use and cached for the life of this info object.
                If IsNothing(_systemView) Then _systemView = New clsSystemView(Me.ndDb)
                Return _systemView
            End Get
        End Property
        Private _systemView As clsSystemView

        Public Class clsSystemView
            Private _db As clsDbSql

            Public Sub New(ByVal db As clsDbSql)
                _db = db
            End Sub

            ''' <summary>
            ''' Ritorna informazioni sulle colonne delle viste o delle tabelle, ignorando se maiuscolo o minuscolo
            ''' </summary>
            ''' <param name="flgAllInfo">true per tutte le colonne, false per il nome della colonna</param>
            ''' <param name="objectType">Tabella o Vista</param>
            ''' <param name="colName">Nome della colonna o '' per tutte</param>
            ''' <param name="colNameIniziaPer">Parte iniziale del nome della colonna da ricercare o '' per non filtrare.(impostato solo quandi colName viene passato vuoto)</param>
            Public Function ndGetColumns(ByVal flgAllInfo As Boolean, ByVal objectType As enObjectType, ByVal colName As String, ByVal colNameIniziaPer As String, ByVal dbName As String) As DataTable

                Dim strWhere As String = ""
                ' The filter is always an OR of two parts: colName "" with prefix "" gives "1=0 or
                ' 1=1" (all columns), colName "Id" gives "C.name='Id' or 1=0", and colName "" with
                ' prefix "Cod" gives "1=0 or C.name like 'Cod%' ESCAPE '\'".
                If colName = "" Then strWhere = "1=0 or " Else strWhere = "C.name='" & colName.Replace("'", "''") & "' or "

                If colNameIniziaPer = "" Then
                    strWhere &= If(colName = "", "1=1", "1=0")
                Else
                    ' The underscore is escaped because LIKE treats it as a single-character
                    ' wildcard; quotes are doubled to stay inside the literal.
                    colNameIniziaPer = colNameIniziaPer.Replace("_", "\_").Replace("'", "''")
                    strWhere &= "C.name like '" & colNameIniziaPer & "%' ESCAPE '\'"
                End If
                Return ndGetColumns(flgAllInfo, objectType, strWhere, dbName)
            End Function

            ''' <summary>
            ''' Ritorna informazioni sulle colonne delle viste o delle tabelle, ignorando se maiuscolo o minuscolo
            ''' </summary>
            ''' <param name="flgAllInfo">true per tutte le colonne, false per il nome della colonna</param>
            ''' <param name="objectType">Tabella o Vista</param>
            ''' <param name="strWhere">Condizione Where</param>
            Public Function ndGetColumns(ByVal flgAllInfo As Boolean, ByVal objectType As enObjectType, ByVal strWhere As String, ByVal dbName As String) As DataTable
                Dim db As String = dbName
                ' An empty dbName queries the current database; otherwise the name is
                ' bracket-quoted with ']' doubled, so my]db becomes the prefix [my]]db].
                If db <> "" Then
                    db = "[" & db.Replace("]", "]]") & "]."
                End If

                ' The flags are turned into a list of sys object type codes, joined into an IN
                ' list of the form ('a','b').
                Dim tipi As List(Of String) = _enumSpecifici.ndToListType(objectType)

                Dim [select] As String
                [select] = "O.name tableName,"
                ' The first result column is always tableName, followed by every sys.all_columns
                ' column or only its name.
                If flgAllInfo Then [select] &= "C.* " Else [select] &= "C.name "

                ' strWhere is inserted as given inside parentheses, after the object type filter.
                Dim sql As String = "select " & [select] & "from " & db & "sys.[all_columns] C inner join " & db & "[sys].[all_objects] O on C.object_id=O.object_id where O.type IN " & _IEnumerable.ndToString(tipi, "('", "')", "','") & " and (" & strWhere & ") "
                Dim cmd As New SqlCommand(sql)
                ' Runs through the owning database's ndExeDT, which receives a command with no
                ' connection set.
                Return _db.ndExeDT(cmd)
            End Function
        End Class
    End Class

    ''' <summary>
    ''' Classe che svolge operazioni sul database tramite il sistema SMO di Sql Server
    ''' </summary>
    Public Class clsSmo
        Public Sub New(ByVal db As clsDbSql)
            _db = db
            ' Connects right away, so creating the object needs a reachable server.
            Me.ndConnect()
        End Sub
        Private _smoServer As Microsoft.SqlServer.Management.Smo.Server
        Private _db As clsDbSql

        Private Sub ndConnect()
            Dim sc As New Microsoft.SqlServer.Management.Common.ServerConnection
            sc.ConnectionString = _db._StrConnection
            _smoServer = New Microsoft.SqlServer.Management.Smo.Server(sc)
        End Sub

        ''' <summary>
        ''' Ritorna un oggetto contenente lo script 'create' per ricreare la tabella. Le opzioni di default sono:
        ''' Indici non inclusi, Default inclusi, collate non incluso
        ''' </summary>
        Public Function ndGetCreateTableScript(ByVal tableName As String, Optional ByVal blnIndexes As Boolean = False, Optional ByVal blnDefault As Boolean = True, Optional ByVal blnCollate As Boolean = False) As Specialized.StringCollection
            ' Maps the flags onto ScriptingOptions; the collation flag is inverted because the
            ' option is NoCollation.
            Dim so As New Microsoft.SqlServer.Management.Smo.ScriptingOptions
            so.Indexes = blnIndexes
            so.NoCollation = Not blnCollate
            so.DriDefaults = blnDefault
            Return ndGetCreateTableScript(tableName, so)
        End Function
        Public Function ndGetCreateTableScript(ByVal tableName As String, ByVal so As Microsoft.SqlServer.Management.Smo.ScriptingOptions) As Specialized.StringCollection
            ' The database is looked up by the name taken when this clsDbSql was built, and the
            ' table by name inside it.
            Dim db As Microsoft.SqlServer.Management.Smo.Database = _smoServer.Databases(_db.ndDatabaseName)
            Dim table As Microsoft.SqlServer.Management.Smo.Table = db.Tables(tableName)
            Return table.Script(so)
        End Function


        ''' <summary>
        ''' Ritorna uno script per creare la vista in esame
        ''' </summary>
        Public Function ndGetCreateViewScript(ByVal viewName As String) As Specialized.StringCollection
            Dim db As Microsoft.SqlServer.Management.Smo.Database = _smoServer.Databases(_db.ndDatabaseName)
            Dim view As Microsoft.SqlServer.Management.Smo.View = db.Views(viewName)
            Return view.Script()
        End Function


        ''' <summary>
        ''' Ritorna uno script per creare tutte le viste
        ''' </summary>
        Public Function ndGetCreateViewsScript() As String()
            Dim res As New List(Of String)
            Dim db As Microsoft.SqlServer.Management.Smo.Database = _smoServer.Databases(_db.ndDatabaseName)
            For Each view As Microsoft.SqlServer.Management.Smo.View In db.Views
                ' System views are skipped, and the script lines of all the other views are
                ' appended into one flat array rather than one entry per view.
                If view.IsSystemObject Then Continue For

                Dim col As Specialized.StringCollection = view.Script()
                For Each riga As String In col
                    res.Add(riga)
                Next
            Next
            Return res.ToArray
        End Function
    End Class

    ''' <summary>
    ''' Tipo specifico sqlserver
    ''' </summary>
    <Flags()> _
    Public Enum enObjectType As Integer
        ''' <summary>
        ''' Bit values, so all equals user_table Or view.
        ''' </summary>
        user_table = 1
        view = 2
        all = 3
    End Enum


End Class
