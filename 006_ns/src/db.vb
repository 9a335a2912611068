' Copies rows between a database and spreadsheet workbooks. clsDbSqlRowQuery keeps one named
' parameter per column and builds a parameterised UPDATE or INSERT for one table inside a
' caller-supplied transaction; it then reuses the command text and only copies new values in.
' clsDbXls tidies sheet and header names through the Excel interop, reads sheets over an OLE DB
' connection, and creates a table from a sheet's header row. Its import feeds each sheet row into
' one clsDbSqlRowQuery and inserts it, committing once at the end.
Imports System.Data.OleDb
Imports System.Text

Public Class clsDbSqlRowQuery
    ''' <summary>
    ''' _cmdUp and _cmdIns are built lazily; the two ToRefresh flags say whether the SQL text must
    ''' be rebuilt because a new column was added since the last build.
    ''' </summary>
    Private _cmdUp As SqlClient.SqlCommand
    Private _cmdIns As SqlClient.SqlCommand
    Private _cmdUpToRefresh As Boolean = True
    Private _cmdInsToRefresh As Boolean = True
    Private _db As clsDbSql
    Private _t As SqlClient.SqlTransaction
    Private _nomeTab As String
    ''' <summary>
    ''' Table name without its schema prefix, used only for metadata lookups in _db.
    ''' </summary>
    Private _nomeTabBreve As String
    ''' <summary>
    ''' Empty when the key is not an identity; otherwise the first key column, which ndExeUpdate and
    ''' ndExeInsert use to fill the result's identity.
    ''' </summary>
    Private _colIdentityName As String = ""

    ''' <summary>
    ''' Keyed case-insensitively, so "Nome" and "nome" address the same parameter.
    ''' </summary>
    Private _lstPar As New Dictionary(Of String, clsPar)(New ndGen.clsCaseInsensitiveEqualityComparer)
    'deprettomi la gestione con nomi di colonna case sensitive

    Sub New(ByVal db As clsDbSql, ByVal t As SqlClient.SqlTransaction, ByVal nomeTab As String, ByVal isIdentity As Boolean, ByVal ParamArray lstColKeyName() As String)
        _db = db
        _t = t
        _nomeTab = nomeTab

        ' Example: "dbo.Clienti" gives "Clienti"; a name without a dot is used as is.
        If _nomeTab.Contains(".") Then _nomeTabBreve = _nomeTab.Substring(_nomeTab.LastIndexOf(".") + 1) Else _nomeTabBreve = _nomeTab

        ' Only the first key column is treated as the identity, but isIdentity is stored on every
        ' key parameter.
        If isIdentity Then _colIdentityName = lstColKeyName(0)
        For Each colKeyName As String In lstColKeyName
            ' Each key column's type comes from the table metadata, so every key column must exist
            ' there or the lookup fails.
            Dim par As New SqlClient.SqlParameter(colKeyName, _db(_nomeTabBreve)(colKeyName).ndSqlDbType)
            _lstPar.Add(colKeyName, New clsPar(colKeyName, True, isIdentity, True, False, par))
        Next
        'a questo punto ho tutti i parametri che servono per la chiave primaria
    End Sub

    Default Public Property par(ByVal parName As String, Optional ByVal flgExcludeFromUpdate As Boolean = False, Optional ByVal flgExcludeFromUpdateIfEmpty As Boolean = False) As Object
        Get
            Return _lstPar(parName).sqlParameter.Value
        End Get
        Set(ByVal value As Object)
            ' This overload takes the column type from the table metadata and passes the two
            ' optional flags on.
            par(parName, _db(_nomeTabBreve)(parName).ndSqlDbType, flgExcludeFromUpdate, flgExcludeFromUpdateIfEmpty) = value
        End Set
    End Property

    ''' <summary>
    ''' Reading an unknown name throws from the dictionary. Writing an unknown name adds it as a
    ''' non-key column; its exclusion flags are fixed at that first write and ignored on later
    ''' writes.
    ''' </summary>
    Default Public Property par(ByVal parName As String, ByVal sqlDbType As SqlDbType, Optional ByVal flgExcludeFromUpdate As Boolean = False, Optional ByVal flgExcludeFromUpdateIfEmpty As Boolean = False) As Object
        Get
            Return _lstPar(parName).sqlParameter.Value
        End Get
        Set(ByVal value As Object)
            If _lstPar.ContainsKey(parName) = False Then
                _cmdUpToRefresh = True
                _cmdInsToRefresh = True
                Dim par As New SqlClient.SqlParameter(parName, sqlDbType)
                _lstPar.Add(parName, New clsPar(parName, False, False, flgExcludeFromUpdate, flgExcludeFromUpdateIfEmpty, par))
            End If

            ' Nothing is mapped to a value the column accepts: DBNull if nullable, otherwise "", 0
            ' or False for varchar, int or bit. Any other non-nullable type throws.
            If IsNothing(value) Then
                Dim infoColSql As clsDbSql.clsInfoFieldSql = _db(_nomeTabBreve)(parName)
                If infoColSql.ndNullable Then
                    _lstPar(parName).sqlParameter.Value = DBNull.Value
                Else
                    If infoColSql.ndSqlDbType = SqlDbType.VarChar Then
                        _lstPar(parName).sqlParameter.Value = ""
                    ElseIf infoColSql.ndSqlDbType = SqlDbType.Int Then
                        _lstPar(parName).sqlParameter.Value = 0
                    ElseIf infoColSql.ndSqlDbType = SqlDbType.Bit Then
                        _lstPar(parName).sqlParameter.Value = False
                    Else
                        Throw New Exception("Valore del parametro " & parName & " non valido (nothing)")
                    End If
                End If
            Else
                _lstPar(parName).sqlParameter.Value = value
            End If
        End Set
    End Property

    Public Enum enQueryType
        update = 1
        insert = 2
    End Enum

    ''' <summary>
    ''' Result of one execution; identity stays -1 unless the key is an identity and a value was
    ''' read back.
    ''' </summary>
    Public Class clsDbSqlRowQueryRis
        Public identity As Long = -1
        Public queryType As enQueryType
        Public nRecordUpdated As Integer

    End Class
    Public Class clsPar
        Public fieldName As String
        Public isKey As Boolean = False
        Public isIdentity As Boolean = False
        Public flgExcludeFromUpdate As Boolean = False
        Public flgExcludeFromUpdateIfEmpty As Boolean = False
        Public sqlParameter As SqlClient.SqlParameter

        Public Sub New(ByVal fieldName As String, ByVal isKey As Boolean, ByVal isIdentity As Boolean, ByVal flgExcludeFromUpdate As Boolean, ByVal flgExcludeFromUpdateIfEmpty As Boolean, ByVal sqlParameter As SqlClient.SqlParameter)
            Me.fieldName = fieldName
            Me.isKey = isKey
            Me.isIdentity = isIdentity
            Me.flgExcludeFromUpdate = flgExcludeFromUpdate
            Me.flgExcludeFromUpdateIfEmpty = flgExcludeFromUpdateIfEmpty
            Me.sqlParameter = sqlParameter
        End Sub
    End Class

    ''' <summary>
    ''' First call builds the SQL from the current parameters; later calls only copy values, so
    ''' column flags must be settled before the first run.
    ''' </summary>
    Public Function ndExeUpdate() As clsDbSqlRowQueryRis
        Dim ris As New clsDbSqlRowQueryRis
        ris.queryType = enQueryType.update

        If _cmdUpToRefresh Then
            _cmdUp = New SqlClient.SqlCommand("", _t.Connection, _t)

            Dim sb As New StringBuilder(200)
            sb.Append("Update ") : sb.Append(_nomeTab) : sb.Append(" set ")


            Dim virgola As Boolean = False
            ' Every parameter, including keys and excluded ones, is added to the command so the
            ' WHERE clause and later value refreshes find it by name.
            For Each p As clsPar In _lstPar.Values
                If p.isIdentity = False AndAlso p.flgExcludeFromUpdate = False Then
                    If virgola Then sb.Append(", ") Else virgola = True
                    sb.Append(p.fieldName) : sb.Append("=")
                    ' The CASE keeps the stored value when the parameter is NULL. Example: with
                    ' Nome unset to NULL this gives "Nome=case when @Nome is null then Nome else
                    ' @Nome end".
                    If p.flgExcludeFromUpdateIfEmpty Then
                        sb.Append("case when @" & p.fieldName & " is null then " & p.fieldName & " else @" & p.fieldName & " end")
                    Else
                        sb.Append("@" & p.fieldName)
                    End If
                End If

                _cmdUp.Parameters.Add(p.fieldName, p.sqlParameter.SqlDbType).Value = p.sqlParameter.Value
            Next

            ' When only key or excluded columns exist, the SET list would be empty. A no-op
            ' "col=col" on the first added parameter keeps the statement valid; that is the first
            ' key, since the constructor adds keys first.
            If Not virgola Then
                'devo qui aggiungere un'assegnazione di chiave perchè tutti i parametri sono di tipo chiave
                Dim colKey As String = _cmdUp.Parameters(0).ParameterName
                sb.Append(colKey & "=" & colKey)
            End If

            Dim AND_ As Boolean = False
            sb.Append(" where ")
            ' Only key columns form the WHERE clause. Example: key id plus column Nome gives
            ' "Update dbo.T set Nome=@Nome where id=@id".
            For Each p As clsPar In _lstPar.Values
                If p.isKey = False Then
                    Continue For
                End If

                If AND_ Then sb.Append(" and ") Else AND_ = True
                sb.Append(p.fieldName & "=@" & p.fieldName)
            Next

            _cmdUp.CommandText = sb.ToString
            _cmdUpToRefresh = False
        Else
            ndRefreshParametersValue(_cmdUp, enQueryType.update)
        End If

        ris.nRecordUpdated = _cmdUp.ExecuteNonQuery
        ' The identity is read from the input parameter, so it is the id the caller set, reported
        ' only when a row matched.
        If _colIdentityName <> "" AndAlso ris.nRecordUpdated > 0 Then
            ris.identity = _cmdUp.Parameters(_colIdentityName).Value
        End If
        Return ris
    End Function

    ''' <summary>
    ''' Identity columns are left out of both the column list and the values list, so the server
    ''' assigns them.
    ''' </summary>
    Public Function ndExeInsert() As clsDbSqlRowQueryRis
        Dim ris As New clsDbSqlRowQueryRis
        ris.queryType = enQueryType.insert

        If _cmdInsToRefresh Then
            _cmdIns = New SqlClient.SqlCommand("", _t.Connection, _t)

            Dim sb As New StringBuilder(200)
            sb.Append("Insert Into ") : sb.Append(_nomeTab) : sb.Append(" (")
            Dim virgola As Boolean = False
            For Each p As clsPar In _lstPar.Values
                If p.isIdentity Then Continue For

                If virgola Then sb.Append(", ") Else virgola = True
                sb.Append(p.fieldName)

                _cmdIns.Parameters.Add(p.fieldName, p.sqlParameter.SqlDbType).Value = p.sqlParameter.Value
            Next
            sb.Append(") values (")
            virgola = False
            For Each p As clsPar In _lstPar.Values
                If p.isIdentity Then Continue For
                If virgola Then sb.Append(", ") Else virgola = True
                sb.Append("@" & p.fieldName)
            Next

            ' With an identity key, SCOPE_IDENTITY() returns the new id in the same batch and
            ' connection. Without one the batch is still run through ndExeScalar and its result
            ' discarded.
            If _colIdentityName <> "" Then sb.Append(");SELECT SCOPE_IDENTITY();") Else sb.Append(");")
            _cmdIns.CommandText = sb.ToString
            _cmdInsToRefresh = False
        Else
            ndRefreshParametersValue(_cmdIns, enQueryType.insert)
        End If

        If _colIdentityName <> "" Then
            ris.identity = _DbCommand.ndExeScalar(_cmdIns)
        Else
            _DbCommand.ndExeScalar(_cmdIns)
        End If


        Return ris
    End Function

    ''' <summary>
    ''' Tries the update first and falls back to insert when no row matched. The result's queryType
    ''' shows which statement finally ran.
    ''' </summary>
    Public Function ndExeUpsert() As clsDbSqlRowQueryRis
        Dim ris As New clsDbSqlRowQueryRis

        ris = Me.ndExeUpdate
        If ris.nRecordUpdated = 0 Then
            ris = Me.ndExeInsert
        End If

        Return ris
    End Function

    ''' <summary>
    ''' The insert command has no identity parameter, so looking it up by name would fail; that is
    ''' why it is skipped for inserts only.
    ''' </summary>
    Private Sub ndRefreshParametersValue(ByVal cmdToRefresh As SqlClient.SqlCommand, ByVal queryType As enQueryType)
        For Each p As clsPar In _lstPar.Values
            If p.isIdentity AndAlso queryType = enQueryType.insert Then Continue For

            cmdToRefresh.Parameters(p.fieldName).Value = p.sqlParameter.Value
        Next
    End Sub
End Class

Public Class clsDbXls
    Private _xlsName As String
    Public Sub New(ByVal xlsName As String)
        _xlsName = xlsName
    End Sub

    ''' <summary>
    ''' Opens the workbook in its own interop instance. ndGetLstSheetName opens the same file
    ''' separately to collect the names. Each sheet is then found again by name, and its title and
    ''' header cells in row 1 are normalised until the first empty cell. The file is saved in place.
    ''' </summary>
    Public Sub ndAdjustTableAndFieldName()
        Dim xlsApp As New Excel.Application
        Try
            Dim xls As Excel.Workbook = xlsApp.Workbooks.Open(_xlsName)
            With xls
                Dim lstSheetName As List(Of String) = Me.ndGetLstSheetName
                For Each nomeFoglio As String In lstSheetName
                    Dim index = ndGetSheetIndex(xls, nomeFoglio)
                    Dim sheet As Excel.Worksheet = xls.Worksheets(index)
                    'nome del foglio
                    sheet.Name = ndAdjustName(sheet.Name)

                    '-----------------------------
                    For colIdx As Integer = 1 To Integer.MaxValue
                        Dim cell As Excel.Range = sheet.Cells(1, colIdx)
                        If IsNothing(cell.Value) Then Exit For
                        cell.Value = ndAdjustName(cell.Value)
                    Next
                Next

                .Save()
                .Close()
            End With
        Finally
            xlsApp.Quit()
        End Try
    End Sub

    ''' <summary>
    ''' Uses a separate interop instance and closes the workbook and quits even on error. Names come
    ''' back in sheet order, starting from index 1.
    ''' </summary>
    Public Function ndGetLstSheetName() As List(Of String)
        Dim lstSheetName As New List(Of String)
        Dim app As New Excel.Application
        Dim xls As Excel.Workbook = Nothing
        Try
            xls = app.Workbooks.Open(_xlsName)


            For i As Integer = 1 To xls.Worksheets.Count
                Dim sheet As Excel.Worksheet = xls.Worksheets(i)
                lstSheetName.Add(sheet.Name)
            Next
        Finally
            If xls IsNot Nothing Then xls.Close()
            app.Quit()
        End Try

        Return lstSheetName
    End Function

    ''' <summary>
    ''' Spaces and slashes become underscores, "à" becomes "a", and any other character outside A-Z,
    ''' a-z, 0-9 and "_" throws. Example: " Data / ora " gives "Data___ora". Only one trailing
    ''' underscore is removed.
    ''' </summary>
    Private Function ndAdjustName(ByVal name As String) As String
        Dim sb As New StringBuilder(name.Trim.Replace(" ", "_"))

        sb = sb.Replace(" ", "_")
        sb = sb.Replace("/", "_")

        For i As Integer = sb.Length - 1 To 0 Step -1
            Dim ch As Integer = Asc(sb(i))

            If (ch >= Asc("A") AndAlso ch <= Asc("Z")) OrElse
                (ch >= Asc("a") AndAlso ch <= Asc("z")) OrElse
                (ch = Asc("_")) OrElse
                (ch >= Asc("0") AndAlso ch <= Asc("9")) Then
                Continue For
            ElseIf ch = Asc("à") Then
                sb(i) = "a"
            Else
                Throw New Exception("Carattere " & sb(i) & " non gestito")
            End If
        Next


        If sb.ToString.EndsWith("_") Then sb.Remove(sb.Length - 1, 1)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Match is case-insensitive. The 1-based index is returned boxed as Object, and a missing name
    ''' throws.
    ''' </summary>
    Private Function ndGetSheetIndex(ByVal xls As Excel.Workbook, ByVal sheetName As String) As Object
        For i As Integer = 1 To xls.Sheets.Count
            Dim sheet As Excel.Worksheet = xls.Sheets(i)
            If sheet.Name.Equals(sheetName, StringComparison.OrdinalIgnoreCase) Then Return i
        Next

        Throw New Exception("Foglio " & sheetName & " non trovato")
    End Function

    ''' <summary>
    ''' Reads the whole sheet, then for every destination field looks for a sheet column whose
    ''' camel-cased header equals the field name. Matching cells are set on one reused row query,
    ''' and one insert is run per row. Everything runs in one transaction committed after the last
    ''' row, so an exception leaves nothing committed.
    ''' </summary>
    Private Sub ndImportSheet(ByVal cnExcel As OleDbConnection, ByVal sheetName As String, ByVal dbDest As clsDbSql, ByVal tableNameDest As String)
        Dim dt As DataTable = _DbConnection.ndExeDT(cnExcel, "select * from [" & sheetName & "$]")


        Using cn As SqlClient.SqlConnection = dbDest.ndOpenCn
            Dim t As SqlClient.SqlTransaction = cn.BeginTransaction
            ' The destination must have an identity key column named "id"; its value is generated
            ' by the insert.
            Dim rq As New clsDbSqlRowQuery(dbDest, t, tableNameDest, True, "id")

            Dim fields() As clsDbSql.clsInfoFieldSql = dbDest(tableNameDest).ndFields
            'prendo una riga
            For r As Integer = 0 To dt.Rows.Count - 1
                Dim row As DataRow = dt.Rows(r)
                'ed ogni colonna
                For f As Integer = 0 To fields.Length - 1
                    Dim nomeCol As String = fields(f).ndColName
                    Dim c As Integer
                    For c = 0 To dt.Columns.Count - 1
                        Dim nomeColExcel As String = Me.ndGetColName(dt.Columns(c).ColumnName)
                        If nomeColExcel = nomeCol Then
                            ' Every value is sent as a string and converted by the server to the
                            ' column type. An empty cell can't become a number or a date, so for a
                            ' column that isn't text it is sent as Nothing (NULL, or the column's default).
                            If IsDBNull(row(c)) AndAlso _enumSpecifici.ndGetTypeCategory(fields(f).ndSqlDbType) <> ndEnum.enTypeCategory.testo Then
                                rq.par(nomeCol) = Nothing
                            Else
                                rq.par(nomeCol) = CStr(_object.nvl(row(c), ""))
                            End If
                            Exit For
                        End If
                    Next

                    ' c equals the column count only when the inner loop finished without a match.
                    ' The warning is shown for the first row only, and a missing field is never
                    ' added as a parameter.
                    If r = 0 AndAlso c = dt.Columns.Count Then MsgBox("La colonna " & nomeCol & " non è presente nel foglio excel")
                Next

                rq.ndExeInsert()
            Next

            t.Commit()

        End Using
    End Sub

    Private Function ndGetExcelConnection() As OleDbConnection
        ' HDR=Yes makes the first sheet row the column names; IMEX=1 reads mixed-type columns as
        ' text.
        Return New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _xlsName & ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=1""")
    End Function

    ''' <summary>
    ''' Builds a camel-case name from space-separated words. Example: "Data di nascita" gives
    ''' "dataDiNascita". Empty pieces from repeated spaces are skipped, but a leading space makes
    ''' the first word start upper case.
    ''' </summary>
    Private Function ndGetColName(ByVal colNameToFormat As String) As String
        Dim splits() As String = colNameToFormat.Split(" ")

        Dim sb As New StringBuilder

        For i As Integer = 0 To splits.Length - 1
            If splits(i).Trim = "" Then Continue For

            If i = 0 Then
                sb.Append(splits(i).ToLower)
            Else
                sb.Append(splits(i).ToUpper.Substring(0, 1) & splits(i).ToLower.Substring(1).ToLower)
            End If
        Next

        Return sb.ToString
    End Function

    Public Sub ndImport(ByVal sheetName As String, ByVal dbDest As clsDbSql, ByVal tableNameDest As String)
        Using cn As OleDbConnection = Me.ndGetExcelConnection
            cn.Open()
            ndImportSheet(cn, sheetName, dbDest, tableNameDest)
            cn.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Reads only the top row to learn the headers. Every column gets the same colType; for example
    ''' headers "Codice" and "Data nascita" with "varchar(50)" give "create table T ([codice]
    ''' varchar(50), [dataNascita] varchar(50))".
    ''' </summary>
    Public Sub ndCreateTable(ByVal db As clsDbSql, ByVal tableName As String, ByVal colType As String, ByVal sheetName As String)
        Dim dt As DataTable
        Using cn As OleDbConnection = ndGetExcelConnection()
            cn.Open()
            dt = _DbConnection.ndExeDT(cn, "select top 1 * from [" & sheetName & "$]")
            cn.Close()
        End Using

        Dim sql As String = "create table " & tableName & " ("
        For Each col As DataColumn In dt.Columns
            Dim nomeCol As String = Me.ndGetColName(col.ColumnName)

            sql &= "[" & nomeCol & "] " & colType & ", "
        Next
        ' Drops the trailing ", " left by the loop before closing the parenthesis.
        sql = sql.Substring(0, sql.Length - 2) & ")"

        db.ndExeNonQuery(sql)
    End Sub

End Class
