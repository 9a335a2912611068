' Connects to an Access database file through the Jet OLE DB provider and fills the base class's
' schema caches from OLE DB `GetSchema` results. The constructor builds the connection string and
' creates the info object. Table names come from the "tables" schema, and field lists come from
' the "Columns" schema. Fields are grouped by table and attached to table objects that already
' exist. The overloads with Mdb types only narrow what the base returns. Those casts hold because
' the loaders create `clsInfoTableMdb()` and `clsInfoFieldMdb()` arrays.
Imports System.Data.OleDb
Public Class clsDbMdb
    Inherits clsDb(Of OleDbConnection, OleDbTransaction, OleDbCommand, OleDbParameter)
    Protected _StrConnection As String

    Sub New(ByVal nomeFile As String)
        _StrConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
            nomeFile & ";Persist Security Info=True"
        ' Meets the base class's requirement that `_info` is set; nothing is read from the file
        ' until a schema property is first accessed.
        _info = New clsInfoMdb(Me)
    End Sub

    ''' <summary>
    ''' Each call opens a new connection, which the caller must dispose.
    ''' </summary>
    Public Overrides Function ndOpenCn() As OleDbConnection
        Dim cn As New OleDbConnection(_StrConnection)
        cn.Open()
        Return cn
    End Function

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class clsInfoMdb
        Inherits clsInfo

        Public Sub New(ByVal db As clsDbMdb)
            MyBase.New(db)
        End Sub

        Public Overrides Sub ndLoadTablesInfo()
            Const TN_TABLE = "TABLE"
            Dim dt As DataTable
            ' Four slots, all `Nothing` (unrestricted) except the table type. The value `"TABLE"`
            ' keeps user tables and leaves out views and system tables.
            Dim Restrictions(3) As String
            'catalog, schema, table name, table type
            Restrictions(3) = TN_TABLE
            Using cn = ndDb.ndOpenCn
                dt = cn.GetSchema("tables", Restrictions)
            End Using
            ' An upper bound of Count-1 gives Count elements, and an empty array when there are no
            ' rows. Replacing `_tables` discards any field lists cached on the old table objects.
            _tables = New clsInfoTableMdb(dt.Rows.Count - 1) {}
            For i As Integer = 0 To dt.Rows.Count - 1
                Dim dr = dt.Rows(i)
                _tables(i) =
                    New clsInfoTableMdb(dr("table_name"), ndDb)
            Next
        End Sub

        Public Overrides Sub ndLoadFieldsInfo(Optional ByVal tableName As String = "")
            Dim dt As DataTable
            Dim Restrictions() As String
            ' Both branches size the array to four slots; in the Columns schema, slot 2 restricts
            ' by table name, and leaving it `Nothing` loads the columns of every table in a single
            ' query.
            If tableName = "" Then
                ReDim Restrictions(3)
            Else
                ReDim Restrictions(3)
                Restrictions(2) = tableName
            End If
            Using cn = ndDb.ndOpenCn
                dt = cn.GetSchema("Columns", Restrictions)
            End Using
            Dim tableSet As HashSet(Of String) = Nothing
            ' When loading every table, only columns of tables in `ndTables` are kept; this read
            ' may itself load the table list. The filter keeps `Me(t)` below from throwing on
            ' views or system tables.
            If tableName = "" Then
                tableSet = New HashSet(Of String)
                For Each tb In ndTables
                    tableSet.Add(tb.ndName)
                Next
            End If
            Dim curTable As String = ""
            Dim clsTable As clsInfoTableMdb = Nothing
            Dim fields As New Dictionary(Of String, List(Of clsInfoFieldMdb))(New ndGen.clsCaseInsensitiveEqualityComparer)
            For Each dr As DataRow In dt.Rows
                Dim t = dr("TABLE_NAME")
                If Not IsNothing(tableSet) AndAlso Not tableSet.Contains(t) Then
                    Continue For
                End If
                ' Grouping assumes each table's rows arrive together: for A, A, B two groups are
                ' built, but A, B, A would call `fields.Add` a second time for A and throw
                ' `ArgumentException`.
                If t <> curTable Then
                    curTable = t
                    fields.Add(t, New List(Of clsInfoFieldMdb))
                    ' Resolves the existing table object through the default `ndTable` property,
                    ' which loads the table list if needed and throws for a name not in it.
                    clsTable = Me(t)
                End If
                Dim f = fields(curTable)
                ' `DATA_TYPE` reaches the constructor's `String` parameter through an implicit
                ' conversion.
                f.Add(
                    New clsInfoFieldMdb(clsTable, dr("COLUMN_NAME"),
                                dr("COLUMN_DEFAULT"),
                                dr("ORDINAL_POSITION"),
                                dr("IS_NULLABLE"),
                                _object.nvl(dr("NUMERIC_PRECISION"), -1),
                                _object.nvl(dr("NUMERIC_SCALE"), -1),
                                _object.nvl(dr("CHARACTER_MAXIMUM_LENGTH"), -1),
                                dr("DATA_TYPE")
))
            Next
            ' Assigns the arrays to the same table instances that `ndTables` returns. Because the
            ' lists are `List(Of clsInfoFieldMdb)`, `ToArray` yields `clsInfoFieldMdb()`, so the
            ' cast in `clsInfoTableMdb.ndFields` succeeds. Tables with no column rows keep their
            ' previous `_fields`.
            For Each k In fields
                Me(k.Key)._fields = k.Value.ToArray
            Next
        End Sub

        Public Overloads ReadOnly Property ndTables As clsInfoTableMdb()
            Get
                ' Succeeds because `ndLoadTablesInfo` creates the array as `clsInfoTableMdb()`.
                Return DirectCast(MyBase.ndTables, clsInfoTableMdb())
            End Get
        End Property

        Default Public Overloads ReadOnly Property ndTable(ByVal tableName As String) As clsInfoTableMdb
            Get
                Return MyBase.ndTable(tableName)
            End Get
        End Property
    End Class

    Default Public Overloads ReadOnly Property ndItem(ByVal tableName As String) As clsInfoTableMdb
        Get
            ' The base result narrows to `clsInfoTableMdb` because every table object comes from
            ' `clsInfoMdb.ndLoadTablesInfo`.
            Return MyBase.ndItem(tableName)
        End Get
    End Property

    Public Overloads ReadOnly Property ndInfo As clsInfoMdb
        Get
            ' The narrowing holds because the constructor stores a `clsInfoMdb` in `_info`.
            Return MyBase.ndInfo
        End Get
    End Property

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class clsInfoTableMdb
        Inherits clsInfoTable

        Public Sub New(ByVal name As String, ByVal db As clsDbMdb)
            MyBase.New(name, db)
        End Sub

        Public Overloads ReadOnly Property ndFields As clsInfoFieldMdb()
            Get
                Return DirectCast(MyBase.ndFields, clsInfoFieldMdb())
            End Get
        End Property

        Default Public Overloads ReadOnly Property ndField(ByVal fieldName As String) As clsInfoFieldMdb
            Get
                Return MyBase.ndField(fieldName)
            End Get
        End Property
    End Class


    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class clsInfoFieldMdb
        Inherits clsInfoTable.clsInfoField

        Public Sub New(ByVal table As clsInfoTableMdb, ByVal colName As String, _
                       ByVal defaultVal As Object, _
                    ByVal ordinal As Integer, ByVal nullable As Boolean, _
                    ByVal precision As Integer, ByVal scale As Integer, _
                    ByVal maxLength As Integer, _
                    ByVal providerType As String)
            MyBase.New(table, colName, defaultVal, ordinal, nullable, precision, scale, maxLength, providerType)
        End Sub

        ''' <summary>
        ''' Converts the stored string back to `Integer`; a value that is not numeric makes this
        ''' conversion throw.
        ''' </summary>
        Public Shadows ReadOnly Property ndProviderType As Integer
            Get
                Return MyBase.ndProviderType
            End Get
        End Property

        ''' <summary>
        ''' Reinterprets the integer as an enum member; for example, a stored `"3"` becomes 3 and
        ''' then `OleDbType.Integer`.
        ''' </summary>
        Public ReadOnly Property ndOleDbType As OleDbType
            Get
                Return ndProviderType
            End Get
        End Property


        Private Function ndGetOleDbTypeFromProviderType(ByVal providerType As String) As OleDbType
            '' questa non serve più a meno che non ci sana buchi come caricamento campi tramite reader !!
            '' i dati vengon preferibilmente presi da ndGetSchemaRis
            Select Case providerType.ToLower
                Case "bit"
                    Return OleDbType.SmallInt
                Case "tinyint"
                    Return OleDbType.BigInt
                Case "smallint"
                    Return OleDbType.TinyInt
                Case "int"
                    Return OleDbType.BSTR
                Case "bigint"
                    Return OleDbType.Empty
                Case "real"
                    Return OleDbType.IUnknown
                Case "float"
                    Return OleDbType.Currency
                Case "smallmoney"
                    Return OleDbType.UnsignedTinyInt
                Case "money"
                    Return OleDbType.IDispatch
                Case "numeric", "decimal"
                    Return OleDbType.Double
                Case "smalldatetime"
                    Return CType(15, OleDbType)
                Case "datetime"
                    Return OleDbType.Single
                Case "char"
                    Return OleDbType.Integer
                Case "varchar"
                    Return CType(22, OleDbType)
                Case "text"
                    Return OleDbType.UnsignedSmallInt
                Case "nchar"
                    Return OleDbType.Error
                Case "nvarchar"
                    Return OleDbType.Variant
                Case "ntext"
                    Return OleDbType.Boolean
                Case "binary"
                    Return CType(1, OleDbType)
                Case "varbinary"
                    Return OleDbType.UnsignedBigInt
                Case "image"
                    Return OleDbType.[Date]
                Case Else
                    Throw New Exception("ProviderType non riconosciuto")
            End Select
        End Function
    End Class
End Class
