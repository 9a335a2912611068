' Wraps the database classes of the ns namespace in module ndDb and declares the iDb contract for
' running queries against a database. Each wrapper class inherits one ns class and adds nothing
' but a constructor, which passes every argument unchanged to the base constructor, so all
' behaviour comes from the base types. The iDb interface groups its query operations by result
' shape: rows into a list, an affected count, a scalar, a DataTable or a single DataRow. It also
' nests interfaces for schema results, tables, fields and data types, all generic over the same
' four ADO.NET types.
Imports System.Runtime.InteropServices
Imports System.ComponentModel


Public Module ndDb

    ''' <summary>
    ''' Generic over the connection, transaction, command and parameter types. It must be
    ''' subclassed, and it passes its four type arguments straight to the ns base class, so they
    ''' have to satisfy that class's constraints as well.
    ''' </summary>
    Public MustInherit Class clsDb(Of T1 As Common.DbConnection, T2 As Common.DbTransaction, T3 As Common.DbCommand, T4 As Common.DbParameter)
        Inherits ns.clsDb(Of T1, T2, T3, T4)
    End Class


    Public Class clsDbSql
        Inherits ns.clsDbSql
        ''' <summary>
        ''' Server instance, database, credentials and pool bounds all go to the base constructor as
        ''' given. No defaults or checks are applied here.
        ''' </summary>
        Sub New(ByVal istanza As String, database As String, user As String, pwd As String, minPoolSize As Integer, maxPoolSize As Integer)
            MyBase.New(istanza, database, user, pwd, minPoolSize, maxPoolSize)
        End Sub
    End Class

    Public Class clsDbSqlRowQuery
        Inherits ns.clsDbSqlRowQuery
        ''' <summary>
        ''' The transaction is typed as SqlClient.SqlTransaction, which ties this row query to the
        ''' SQL Server classes. The table name and key column name are forwarded unchanged.
        ''' </summary>
        Sub New(ByVal db As ns.clsDbSql, ByVal t As SqlClient.SqlTransaction, ByVal nomeTab As String, ByVal colKeyName As String)
            MyBase.New(db, t, nomeTab, colKeyName)
        End Sub
    End Class

    Public Class clsDbXls
        Inherits ns.clsDbXls
        ''' <summary>
        ''' Forwards only the workbook name. Opening and reading happen in the base class.
        ''' </summary>
        Sub New(ByVal xlsName As String)
            MyBase.New(xlsName)
        End Sub
    End Class

    Public Class clsDbMdb
        Inherits ns.clsDbMdb
        ''' <summary>
        ''' Forwards only the file name to the base class.
        ''' </summary>
        Sub New(ByVal nomeFile As String)
            MyBase.New(nomeFile)
        End Sub
    End Class

    ''' <summary>
    '''   qua stò mettendo le queries standard ...
    '''   attenzione l'interfaccia non esporrà mai nè cn nè tr
    ''' </summary>
    Public Interface iDb(Of T1 As Common.DbConnection, T2 As Common.DbTransaction, T3 As Common.DbCommand, T4 As Common.DbParameter)

        Function ndOpenCn() As T1

        ''' <summary>
        ''' Results go into a list the caller creates and passes in, not into a returned value. The
        ''' caller therefore owns the list and decides whether it starts empty.
        ''' </summary>
        Sub ndExeReader(ByVal ris As List(Of Object()), ByVal sql As String)
        ''' <summary>
        ''' The query text runs inside the given transaction and with the given typed parameters.
        ''' </summary>
        Sub ndExeReader(ByVal ris As List(Of Object()), ByVal qry As String, ByVal t As T2, ByVal par As T4())
        Sub ndExeReader(ByVal ris As List(Of Object()), ByVal sql As String, ByVal par As T4())
        ''' <summary>
        ''' Runs an already built command, so the caller controls its connection, transaction and
        ''' parameters.
        ''' </summary>
        Sub ndExeReader(ByVal ris As List(Of Object()), ByVal cmd As T3)

        ''' <summary>
        ''' The Integer result is the affected count of a non-query statement. This overload runs it
        ''' inside the given transaction.
        ''' </summary>
        Function ndExeNonQuery(ByVal qry As String, ByVal t As T2) As Integer
        Function ndExeNonQuery(ByVal qry As String) As Integer
        Function ndExeNonQuery(ByVal cmd As T3) As Integer

        Function ndExeScalar(ByVal qry As String, ByVal t As T2) As Object
        Function ndExeScalar(ByVal qry As String) As Object
        Function ndExeScalar(ByVal cmd As T3) As Object

        ''' <summary>
        ''' Each result shape has three overloads: plain text, text plus a transaction, or a ready
        ''' command.
        ''' </summary>
        Function ndExeDT(ByVal qry As String) As DataTable
        Function ndExeDT(ByVal qry As String, ByVal t As T2) As DataTable
        Function ndExeDT(ByVal cmd As T3) As DataTable

        ''' <summary>
        ''' Returns a single row rather than a table.
        ''' </summary>
        Function ndExeDR(ByVal qry As String, ByVal t As T2) As DataRow
        Function ndExeDR(ByVal qry As String) As DataRow
        Function ndExeDR(ByVal cmd As T3) As DataRow

        ''' <summary>
        ''' Takes query text and returns column metadata through iGetSchemaRis instead of data rows.
        ''' </summary>
        Function ndGetSchema(ByVal sql As String) As iGetSchemaRis

        ReadOnly Property ndInfo As iInfo

        Interface iGetSchemaRis
            ReadOnly Property ndDt As DataTable
            ''' <summary>
            ''' One entry per result column: name, position, key flag, size, nullability, numeric
            ''' precision and scale, provider type code and the matching .NET type.
            ''' </summary>
            Interface iInfoCol
                ReadOnly Property ndColName As String
                ReadOnly Property ndOrdinal As Integer
                ReadOnly Property ndIsKey As Boolean
                ReadOnly Property ndMaxLength As Integer
                ReadOnly Property ndNullable As Boolean
                ReadOnly Property ndPrecision As Integer
                ReadOnly Property ndProviderType As Integer
                ReadOnly Property ndScale As Integer
                ReadOnly Property ndVBType As Type
            End Interface
        End Interface

        ''' <summary>
        ''' EditorBrowsableState.Never hides these nested interfaces from IntelliSense, but code can
        ''' still use them.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Interface iInfoDataType
            ReadOnly Property ndDataType As String
            ReadOnly Property ndName As String
            ReadOnly Property ndProviderDbType As Integer
        End Interface

        <EditorBrowsable(EditorBrowsableState.Never)>
        Interface iInfo
            ReadOnly Property ndTables As iInfoTable()
            ''' <summary>
            ''' Default property, so callers can index the info object directly with a table name.
            ''' </summary>
            Default ReadOnly Property ndTable(ByVal tableName As String) As iInfoTable
            ''' <summary>
            ''' Separate load steps for data types, tables and fields.
            ''' </summary>
            Sub ndLoadDataTypesInfo()
            Sub ndLoadTablesInfo()
            Sub ndLoadFieldsInfo(Optional ByVal tableName As String = "")
            ReadOnly Property ndDb As iDb(Of T1, T2, T3, T4)
            ReadOnly Property ndDataTypes As iInfoDataType()
        End Interface

        <EditorBrowsable(EditorBrowsableState.Never)>
        Interface iInfoTable
            ReadOnly Property ndFields As iInfoField()
            ''' <summary>
            ''' Default property, so a table can be indexed directly with a field name.
            ''' </summary>
            Default ReadOnly Property ndField(ByVal fieldName As String) As iInfoField

            ReadOnly Property ndDb As iDb(Of T1, T2, T3, T4)
            ReadOnly Property ndName As String

            Interface iInfoField
                ReadOnly Property ndColName As String
                ReadOnly Property ndDefault As Object
                ReadOnly Property ndOrdinal As Integer
                ReadOnly Property ndNullable As Boolean
                ReadOnly Property ndPrecision As Integer
                ReadOnly Property ndScale As Integer
                ReadOnly Property ndMaxLength As Integer
                ReadOnly Property ndProviderType As Object
                ReadOnly Property ndTable As iInfoTable
            End Interface
        End Interface

    End Interface

End Module
