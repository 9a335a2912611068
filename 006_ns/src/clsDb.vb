' Gives a generic, provider-independent base for database access that describes a database's
' schema and runs queries with or without a transaction. A derived class supplies the open
' connection and assigns `_info`, whose loaders fill the cached arrays of tables, fields and data
' types. Table and field lists are loaded lazily. The first read of `ndTables` asks the derived
' loader to fill `_tables`. The first read of a table's `ndFields` calls back through
' `ndInfo.ndLoadFieldsInfo` so the loader can set that same table's `_fields`. Lookups by name
' ignore case and throw when nothing matches. `clsGetSchemaRis` turns a schema `DataTable` into a
' dictionary of column descriptions.
Imports System.Data.OleDb

#Region "Classe Base"

<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
Partial Public MustInherit Class clsDb(Of _
T1 As System.Data.Common.DbConnection, _
T2 As System.Data.Common.DbTransaction, _
T3 As System.Data.Common.DbCommand, _
T4 As System.Data.Common.DbParameter)

    Implements ndDb.iDb(Of T1, T2, T3, T4)

    ''' <summary>
    ''' Derived classes return a connection that is already open, and the caller owns it; the schema
    ''' loaders wrap it in `Using` so it is closed after a single `GetSchema` call.
    ''' </summary>
    Public MustOverride Function ndOpenCn() As T1 Implements ndDb.iDb(Of T1, T2, T3, T4).ndOpenCn

#Region "ndInfo"
    ''' <summary>
    ''' Holds a data type's name, type text and provider type code, set once in the constructor and
    ''' never changed.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class clsInfoDataType
        Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoDataType
        Sub New(ByVal name As String, ByVal dataType As String, _
                ByVal providerDbType As Integer)
            _name = name
            _dataType = dataType
            _providerDbType = providerDbType
        End Sub
        Private _name As String
        Private _dataType As String
        Public ReadOnly Property ndDataType As String Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoDataType.ndDataType
            Get
                Return _dataType
            End Get
        End Property
        Public ReadOnly Property ndName As String Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoDataType.ndName
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property ndProviderDbType As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoDataType.ndProviderDbType
            Get
                Return _providerDbType
            End Get
        End Property
        Private _providerDbType As Integer
    End Class


    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class clsInfoTable
        Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable
        ''' <summary>
        ''' The constructor is protected, so only derived table classes create instances; the field
        ''' list starts as `Nothing` and is filled later by the info loader.
        ''' </summary>
        Protected Sub New(ByVal name As String, ByVal db As ndDb.iDb(Of T1, T2, T3, T4))
            _name = name
            _db = db
        End Sub
        ''' <summary>
        ''' Stays `Nothing` until a loader assigns it; `Protected Friend` lets `clsInfo`-derived
        ''' loaders set it from outside the table. The runtime element type of the assigned array
        ''' decides which array casts in derived classes succeed.
        ''' </summary>
        Protected Friend _fields As clsInfoField()
        Private _name As String
        Private _db As ndDb.iDb(Of T1, T2, T3, T4)
        Public ReadOnly Property ndDb As ndDb.iDb(Of T1, T2, T3, T4) Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.ndDb
            Get
                Return _db
            End Get
        End Property
        Public ReadOnly Property ndName As String Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.ndName
            Get
                Return _name
            End Get
        End Property
        Private ReadOnly Property ndFields1 As ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField() Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.ndFields
            Get
                ' The table does not query the database itself; it asks the owning db's info
                ' object to load fields for its own name, and that loader must find this same
                ' instance through `ndInfo` and set `_fields`. If no column rows match, `_fields`
                ' stays `Nothing` and is returned as such, and the next read tries again.
                If IsNothing(_fields) Then
                    _db.ndInfo.ndLoadFieldsInfo(_name)
                End If
                Return _fields
            End Get
        End Property

        Public Overloads ReadOnly Property ndFields As clsInfoField()
            Get
                ' Only the static type of the array changes here: the interface array returned by
                ' `ndFields1` is really the `clsInfoField()` stored in `_fields`.
                Return DirectCast(ndFields1, clsInfoField())
            End Get
        End Property

        Private ReadOnly Property ndField1(ByVal fieldName As String) As ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.ndField
            Get
                ' Linear scan with ordinal, case-insensitive comparison, so `"ID"` matches `"Id"`
                ' and the first match wins; when no fields were loaded, `ndFields` is `Nothing`
                ' and reading `Length` throws.
                For i = 0 To ndFields.Length - 1
                    If ndFields(i).ndColName.Equals(fieldName, StringComparison.OrdinalIgnoreCase) Then
                        Return ndFields(i)
                    End If
                Next
                ' A missing column raises a plain `Exception` instead of returning `Nothing`, so
                ' callers probing for optional columns must catch it.
                Throw New Exception("Campo " & fieldName & " non trovato nella tabella " & ndName)
            End Get
        End Property
        ''' <summary>
        ''' Default property, so `table("Name")` returns the field; the interface result narrows to
        ''' `clsInfoField` because it comes out of `_fields`.
        ''' </summary>
        Default Public Overloads ReadOnly Property ndField(ByVal fieldName As String) As clsInfoField
            Get
                Return ndField1(fieldName)
            End Get
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Class clsInfoField
            Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField

            Private _table As clsInfoTable

            ''' <summary>
            ''' Stores every value as given, with no checks, and keeps a back reference to the
            ''' owning table for `ndTable`.
            ''' </summary>
            Sub New(ByVal table As clsInfoTable, ByVal colName As String, _
                    ByVal defaultVal As Object, ByVal ordinal As Integer, ByVal nullable As Boolean, _
                    ByVal precision As Integer, ByVal scale As Integer, _
                    ByVal maxLength As Integer, _
                    ByVal providerType As Object)

                _table = table
                _colName = colName
                _default = defaultVal
                _ordinal = ordinal
                _nullable = nullable
                _precision = precision
                _scale = scale
                _maxLength = maxLength
                _providerType = providerType
            End Sub
            Private _colName As String
            Private _default As Object
            Private _ordinal As Integer
            Private _nullable As Boolean
            Private _precision As Integer
            Private _scale As Integer
            Private _maxLength As Integer

            ''' <summary>
            ''' Typed `Object` so each provider can store its own form; the Mdb subclass stores a
            ''' string and converts it when read.
            ''' </summary>
            Private _providerType As Object

            Public ReadOnly Property ndColName As String Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField.ndColName
                Get
                    Return _colName
                End Get
            End Property

            Public ReadOnly Property ndDefault As Object Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField.ndDefault
                Get
                    Return _default
                End Get
            End Property

            Public ReadOnly Property ndOrdinal As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField.ndOrdinal
                Get
                    Return _ordinal
                End Get
            End Property


            Public ReadOnly Property ndNullable As Boolean Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField.ndNullable
                Get
                    Return _nullable
                End Get
            End Property

            Public ReadOnly Property ndPrecision As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField.ndPrecision
                Get
                    Return _precision
                End Get
            End Property

            Public ReadOnly Property ndScale As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField.ndScale
                Get
                    Return _scale
                End Get
            End Property
            Public ReadOnly Property ndMaxLength As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField.ndMaxLength
                Get
                    Return _maxLength
                End Get
            End Property

            Public ReadOnly Property ndProviderType As Object Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField.ndProviderType
                Get
                    Return _providerType
                End Get
            End Property

            Public ReadOnly Property ndTable As ndDb.iDb(Of T1, T2, T3, T4).iInfoTable Implements ndDb.iDb(Of T1, T2, T3, T4).iInfoTable.iInfoField.ndTable
                Get
                    Return _table
                End Get
            End Property
        End Class
    End Class

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Partial Public MustInherit Class clsInfo
        Implements ndDb.iDb(Of T1, T2, T3, T4).iInfo
        ''' <summary>
        ''' `Nothing` in either array means "not loaded yet"; derived loaders assign them, and the
        ''' getters below trigger the load on first read.
        ''' </summary>
        Protected _tables As clsInfoTable()
        Protected _dataTypes As clsInfoDataType()
        Private _db As ndDb.iDb(Of T1, T2, T3, T4)
        Sub New(ByVal db As ndDb.iDb(Of T1, T2, T3, T4))
            _db = db
        End Sub
        Private ReadOnly Property ndTables1 As ndDb.iDb(Of T1, T2, T3, T4).iInfoTable() Implements ndDb.iDb(Of T1, T2, T3, T4).iInfo.ndTables
            Get
                ' Relies on the override assigning `_tables`; if it leaves the field `Nothing`,
                ' callers get `Nothing` and every later read loads again.
                If IsNothing(_tables) Then
                    Me.ndLoadTablesInfo()
                End If
                Return _tables
            End Get
        End Property

        Public Overloads ReadOnly Property ndTables As clsInfoTable()
            Get
                ' The array cast succeeds only because the loader builds the array with
                ' `clsInfoTable` or a derived element type; the Mdb loader uses
                ' `clsInfoTableMdb()`, which also makes the narrower cast in the derived class
                ' succeed.
                Return DirectCast(ndTables1, clsInfoTable())
            End Get
        End Property

        ''' <summary>
        ''' Overrides must fill `_tables` with new table objects whose field lists are not yet
        ''' loaded.
        ''' </summary>
        Public MustOverride Sub ndLoadTablesInfo() Implements ndDb.iDb(Of T1, T2, T3, T4).iInfo.ndLoadTablesInfo

        ''' <summary>
        ''' An empty name means every table; overrides must set `_fields` on the table instances
        ''' already held in `_tables`, not on new ones.
        ''' </summary>
        Public MustOverride Sub ndLoadFieldsInfo(Optional ByVal tableName As String = "") Implements ndDb.iDb(Of T1, T2, T3, T4).iInfo.ndLoadFieldsInfo

        Public ReadOnly Property ndDb As ndDb.iDb(Of T1, T2, T3, T4) Implements ndDb.iDb(Of T1, T2, T3, T4).iInfo.ndDb
            Get
                Return _db
            End Get
        End Property
        Private ReadOnly Property ndTable1(ByVal tableName As String) As ndDb.iDb(Of T1, T2, T3, T4).iInfoTable Implements ndDb.iDb(Of T1, T2, T3, T4).iInfo.ndTable
            Get
                ' Reading `ndTables` may trigger the table load; the comparison ignores case and
                ' returns the first table that matches.
                For Each tb In ndTables
                    If tb.ndName.Equals(tableName, StringComparison.OrdinalIgnoreCase) Then
                        Return tb
                    End If
                Next
                ' An unknown name throws instead of returning `Nothing`.
                Throw New Exception("Tabella " & tableName & " non trovata")
            End Get
        End Property

        ''' <summary>
        ''' Default property, so `info("Orders")` returns the typed table.
        ''' </summary>
        Default Public Overloads ReadOnly Property ndTable(ByVal tableName As String) As clsInfoTable
            Get
                Return ndTable1(tableName)
            End Get
        End Property
        Public ReadOnly Property ndDataTypes As ndDb.iDb(Of T1, T2, T3, T4).iInfoDataType() Implements ndDb.iDb(Of T1, T2, T3, T4).iInfo.ndDataTypes
            Get
                ' Depends on `ndLoadDataTypesInfo` assigning `_dataTypes`; otherwise `Nothing` is
                ' returned and each read calls it again.
                If IsNothing(_dataTypes) Then
                    Me.ndLoadDataTypesInfo()
                End If
                Return _dataTypes
            End Get
        End Property
    End Class
#End Region

#Region "GetSchemaRis"

    ''' <summary>
    ''' Wraps a schema `DataTable` whose columns carry the names used by
    ''' `DbDataReader.GetSchemaTable` (`ColumnName`, `IsHidden`, `AllowDBNull` …) and indexes its
    ''' visible rows by column name.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class clsGetSchemaRis
        Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis

        Private _dt As DataTable
        ''' <summary>
        ''' Keyed by `ColumnName`; a repeated name among visible rows makes `Add` throw
        ''' `ArgumentException`.
        ''' </summary>
        Private _lstInfoCol As New Dictionary(Of String, ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol)(New ndGen.clsCaseInsensitiveEqualityComparer)
        Public ReadOnly Property ndDt As DataTable Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.ndDt
            Get
                Return _dt
            End Get
        End Property

        Public ReadOnly Property ndLstInfoCol As Dictionary(Of String, ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol)
            Get
                Return _lstInfoCol
            End Get
        End Property

        Sub New(ByVal dt As DataTable)
            _dt = dt
            ' Walks backwards so that `RemoveAt(i)` only shifts rows already visited. With three
            ' rows where row 1 is hidden: i=2 is added, i=1 is removed (row 2 moves to index 1,
            ' already done), and i=0 is added. The caller's table itself loses its hidden rows,
            ' and `ndDt` exposes that trimmed table.
            For i = dt.Rows.Count - 1 To 0 Step -1
                With dt.Rows(i)
                    If CBool(.Item("isHidden")) Then
                        dt.Rows.RemoveAt(i)
                    Else
                        ' Entries are added in reverse row order.
                        _lstInfoCol.Add(.Item("ColumnName"), New clsInfoCol(dt.Rows(i)))
                    End If
                End With
            Next
        End Sub

        Public Class clsInfoCol
            Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol

            Private _colName As String
            Private _ordinal As Integer
            Private _isKey As Boolean
            Private _nullable As Boolean
            Private _precision As Integer
            Private _scale As Integer
            Private _maxLength As Integer
            Private _providerType As Integer
            Private _VBType As Type

            ''' <summary>
            ''' Each item is converted implicitly to the field's type, so a `DBNull` in any of these
            ''' schema columns makes the conversion throw.
            ''' </summary>
            Sub New(ByVal dr As DataRow)
                With dr
                    _colName = .Item("ColumnName")
                    _ordinal = .Item("ColumnOrdinal")
                    _isKey = .Item("IsKey")
                    _nullable = .Item("AllowDBNull")
                    _precision = .Item("NumericPrecision")
                    _scale = .Item("NumericScale")
                    _maxLength = .Item("ColumnSize")
                    _providerType = .Item("ProviderType")
                    ' `DataType` holds the .NET `System.Type` of the column's values.
                    _VBType = .Item("DataType")
                End With
            End Sub


            Public ReadOnly Property ndColName As String Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol.ndColName
                Get
                    Return _colName
                End Get
            End Property

            Public ReadOnly Property ndOrdinal As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol.ndOrdinal
                Get
                    Return _ordinal
                End Get
            End Property

            Public ReadOnly Property ndIsKey As Boolean Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol.ndIsKey
                Get
                    Return _isKey
                End Get
            End Property

            Public ReadOnly Property ndMaxLength As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol.ndMaxLength
                Get
                    Return _maxLength
                End Get
            End Property

            Public ReadOnly Property ndNullable As Boolean Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol.ndNullable
                Get
                    Return _nullable
                End Get
            End Property

            Public ReadOnly Property ndPrecision As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol.ndPrecision
                Get
                    Return _precision
                End Get
            End Property

            Public ReadOnly Property ndProviderType As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol.ndProviderType
                Get
                    Return _providerType
                End Get
            End Property

            Public ReadOnly Property ndScale As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol.ndScale
                Get
                    Return _scale
                End Get
            End Property

            Public ReadOnly Property ndVBType As Type Implements ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis.iInfoCol.ndVBType
                Get
                    Return _VBType
                End Get
            End Property
        End Class

    End Class
#End Region

    ''' <summary>
    ''' Derived constructors must assign this; until they do, `ndItem` dereferences `Nothing` and
    ''' throws.
    ''' </summary>
    Protected _info As ndDb.iDb(Of T1, T2, T3, T4).iInfo
    Public ReadOnly Property ndInfo As ndDb.iDb(Of T1, T2, T3, T4).iInfo Implements ndDb.iDb(Of T1, T2, T3, T4).ndInfo
        Get
            Return _info
        End Get
    End Property

    ''' <summary>
    ''' Shortcut so `db("Orders")` reaches `ndInfo.ndTable`, with the same case-insensitive lookup
    ''' and exception on a miss.
    ''' </summary>
    Default Public ReadOnly Property ndItem(ByVal tableName As String) As ndDb.iDb(Of T1, T2, T3, T4).iInfoTable
        Get
            Return ndInfo.ndTable(tableName)
        End Get
    End Property


    ''' <summary>
    ''' The same dispatch is used by the other transaction-aware methods below: a `Nothing`
    ''' transaction goes to the overload of the same name without one, and any other transaction
    ''' goes to the `_DbTransaction` helper with the transaction passed first.
    ''' </summary>
    Public Function ndExeDR(ByVal qry As String, ByVal t As T2) As System.Data.DataRow Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeDR
        If IsNothing(t) Then
            Return ndExeDR(qry)
        Else
            Return _DbTransaction.ndExeDR(t, qry)
        End If
    End Function

    Public Function ndExeDT(ByVal qry As String, ByVal t As T2) As System.Data.DataTable Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeDT
        If IsNothing(t) Then
            Return ndExeDT(qry)
        Else
            Return _DbTransaction.ndExeDT(t, qry)
        End If
    End Function

    Public Function ndExeNonQuery(ByVal qry As String, ByVal t As T2) As System.Int32 Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeNonQuery
        If IsNothing(t) Then
            Return ndExeNonQuery(qry)
        Else
            Return _DbTransaction.ndExeNonQuery(t, qry)
        End If
    End Function

    Public Sub ndExeReader(ByVal ris As System.Collections.Generic.List(Of Object()), ByVal qry As String) Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeReader
        ndExeReader(ris, qry, Nothing)
    End Sub

    Public Sub ndExeReader(ByVal ris As System.Collections.Generic.List(Of Object()), ByVal qry As String, ByVal t As T2, ByVal par As T4()) Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeReader
        ' `t` must not be `Nothing`, since its connection is dereferenced. The command runs on the
        ' transaction's connection and is enlisted in that transaction, because ADO.NET providers
        ' refuse a command on a connection with a pending local transaction unless `Transaction`
        ' is set.
        Dim cmd = t.Connection.CreateCommand
        cmd.Connection = t.Connection
        cmd.Transaction = t
        cmd.CommandText = qry
        ' `par` may be `Nothing`, and the query then runs without parameters.
        If Not IsNothing(par) Then
            cmd.Parameters.AddRange(par)
        End If
        ' Passes `ris` and the prepared command on to the overload that takes a command.
        ndExeReader(ris, cmd)
    End Sub

    ''' <summary>
    ''' Same dispatch as `ndExeDR`.
    ''' </summary>
    Public Function ndExeScalar(ByVal qry As String, ByVal t As T2) As System.Object Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeScalar
        If IsNothing(t) Then
            Return ndExeScalar(qry)
        Else
            Return _DbTransaction.ndExeScalar(t, qry)
        End If
    End Function
End Class
#End Region
