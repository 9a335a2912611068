''' <summary>
''' Builds and runs parameterised update, insert and upsert statements for a single row of one
''' table, inside a given OleDb transaction. The constructor registers the key columns, the default
''' par property registers further columns and holds their current values, and each column's type
''' and nullability come from the column information that _db returns for the table's short name.
''' Each command's text is generated on first use and again after a new column is added; otherwise
''' only the held values are copied into the cached command's parameters. ndExeUpsert tries the
''' update first and inserts only when no row was affected.
''' </summary>
Public Class clsDbMdbRowQuery
    Private _cmdUp As OleDb.OleDbCommand
    Private _cmdIns As OleDb.OleDbCommand
    ''' <summary>
    ''' Both flags start True so the first call builds its command; adding a new column through par
    ''' sets them back to True, since the cached text and parameters no longer cover every column.
    ''' </summary>
    Private _cmdUpToRefresh As Boolean = True
    Private _cmdInsToRefresh As Boolean = True

    Private _db As clsDbMdb

    Private _t As OleDb.OleDbTransaction
    Private _nomeTab As String
    Private _nomeTabBreve As String

    ''' <summary>
    ''' Stays empty without an identity; otherwise it holds the first key column's name, used to
    ''' read back the identity after an update and to append the identity select to the insert.
    ''' </summary>
    Private _colIdentityName As String = ""

    ''' <summary>
    ''' Maps column name to clsPar with the given comparer; lookups, generated SQL and command
    ''' parameter names all use these keys.
    ''' </summary>
    Private _lstPar As Dictionary(Of String, clsPar) = New Dictionary(Of String, clsPar)(New ndGen.clsCaseInsensitiveEqualityComparer())
    Sub New(db As clsDbMdb, t As OleDb.OleDbTransaction, nomeTab As String, isIdentity As Boolean, ParamArray lstColKeyName As String())
        _db = db

        _t = t
        _nomeTab = nomeTab
        ' For "sch.Orders", LastIndexOf(".") is 3, so the short name is "Orders". It is used only
        ' for column lookups in _db, while the full name goes into the SQL.
        If _nomeTab.Contains(".") Then
            _nomeTabBreve = _nomeTab.Substring(_nomeTab.LastIndexOf(".") + 1)
        Else
            _nomeTabBreve = _nomeTab
        End If
        ' With isIdentity and no key names, reading element 0 throws IndexOutOfRangeException.
        If isIdentity Then _colIdentityName = lstColKeyName(0)


        ' Every key gets isKey and flgExcludeFromUpdate True, plus isIdentity from the argument.
        ' So keys never enter the update's set clause and, when isIdentity is True, never enter
        ' the insert.
        For Each name As String In lstColKeyName
            Dim oleparam = New Data.OleDb.OleDbParameter(name, _db(_nomeTabBreve)(name).ndOleDbType)
            _lstPar.Add(name, New clsPar(name, True, isIdentity, True, oleparam))
        Next
    End Sub

    ''' <summary>
    ''' Getting a column that was never set or registered as a key throws from the dictionary.
    ''' flgExcludeFromUpdate is taken only when the column is first set; later sets change just the
    ''' value.
    ''' </summary>
    Default Property par(parName As String, Optional flgExcludeFromUpdate As Boolean = False) As Object
        Get
            Return _lstPar(parName).mdbParameter.Value
        End Get
        Set(value As Object)
            If Not _lstPar.ContainsKey(parName) Then
                _cmdUpToRefresh = True
                _cmdInsToRefresh = True
                Dim oleparam = New Data.OleDb.OleDbParameter(parName, _db(_nomeTabBreve)(parName).ndOleDbType)
                _lstPar.Add(parName, New clsPar(parName, False, False, flgExcludeFromUpdate, oleparam))
            End If
            ' Nothing becomes DBNull for nullable columns. Otherwise it becomes a type default: ""
            ' for VarChar, 0 for Integer, False for Boolean; any other type throws.
            If IsNothing(value) Then
                Dim info = _db(_nomeTabBreve)(parName)
                If info.ndNullable Then
                    _lstPar(parName).mdbParameter.Value = DBNull.Value
                ElseIf info.ndOleDbType = Data.OleDb.OleDbType.VarChar Then
                    _lstPar(parName).mdbParameter.Value = ""
                ElseIf info.ndOleDbType = OleDb.OleDbType.Integer Then
                    _lstPar(parName).mdbParameter.Value = 0
                ElseIf info.ndOleDbType = OleDb.OleDbType.Boolean Then
                    _lstPar(parName).mdbParameter.Value = False
                Else
                    Throw New Exception("Valore del parametro " & parName & " non valido (nothing)")
                End If
            Else
                _lstPar(parName).mdbParameter.Value = value
            End If

        End Set
    End Property
    Function ndExeUpdate() As clsDbMdbRowQueryRis
        Dim dbMdbRowQueryRis As New clsDbMdbRowQueryRis
        dbMdbRowQueryRis.queryType = enQueryType.update
        If _cmdUpToRefresh Then
            _cmdUp = New OleDb.OleDbCommand("", _t.Connection, _t)
            Dim str1 As New Text.StringBuilder(200)
            str1.Append("Update " & _nomeTab & " set ")
            Dim virg As Boolean = False


            For Each param As clsPar In _lstPar.Values
                If Not param.isIdentity AndAlso Not param.flgExcludeFromUpdate Then
                    If virg Then
                        str1.Append(", ")
                    Else
                        virg = True
                    End If
                    str1.Append(param.fieldName)
                    str1.Append("=")
                    str1.Append("@" & param.fieldName)
                    ' Parameters are added in the same order as their placeholders, set clause
                    ' first and where clause after, because OleDb binds them by position.
                    _cmdUp.Parameters.Add(param.fieldName, param.mdbParameter.OleDbType).Value = param.mdbParameter.Value
                End If
            Next
            ' When every column is a key or excluded, "id=id" keeps the set clause non-empty, so
            ' the table then needs a column named id.
            If Not virg Then
                str1.Append("id=id")
            End If
            Dim and1 As Boolean = False
            str1.Append(" where ")
            For Each param As clsPar In _lstPar.Values
                ' Keys form the where clause, joined with and, so only rows matching every key
                ' value are touched.
                If Not param.isKey Then Continue For
                If and1 Then
                    str1.Append(" and ")
                Else
                    and1 = True
                End If
                str1.Append(param.fieldName & "=@" & param.fieldName)
                _cmdUp.Parameters.Add(param.fieldName, param.mdbParameter.OleDbType).Value = param.mdbParameter.Value
            Next
            _cmdUp.CommandText = str1.ToString
            _cmdUpToRefresh = False
        Else
            ' The cached command already has one parameter per used column; only values are
            ' copied.
            ndRefreshParametersValue(_cmdUp, enQueryType.update)
        End If


        dbMdbRowQueryRis.nRecordUpdated = _cmdUp.ExecuteNonQuery


        If _colIdentityName <> "" AndAlso dbMdbRowQueryRis.nRecordUpdated > 0 Then
            ' The update does not change the identity, so this returns the value used in the where
            ' clause.
            dbMdbRowQueryRis.identity = _cmdUp.Parameters(_colIdentityName).Value
        End If
        Return dbMdbRowQueryRis
    End Function
    Function ndExeInsert() As clsDbMdbRowQueryRis
        Dim queryRis As New clsDbMdbRowQueryRis
        queryRis.queryType = enQueryType.insert
        If _cmdInsToRefresh Then
            _cmdIns = New OleDb.OleDbCommand("", _t.Connection, _t)
            Dim str1 As New Text.StringBuilder(200)
            str1.Append("Insert Into " & _nomeTab & " (")

            Dim virg As Boolean = False
            ' Both this loop and the placeholder loop walk the dictionary with the same skip rule,
            ' so the nth column lines up with the nth placeholder and parameter.
            For Each colName As clsPar In _lstPar.Values
                If colName.isIdentity Then Continue For
                If virg Then
                    str1.Append(", ")
                Else
                    virg = True
                End If

                str1.Append(colName.fieldName)
                _cmdIns.Parameters.Add(colName.fieldName, colName.mdbParameter.OleDbType).Value = colName.mdbParameter.Value
            Next

            str1.Append(") values (")

            virg = False
            For Each colName As clsPar In _lstPar.Values
                If colName.isIdentity Then Continue For
                If virg Then
                    str1.Append(", ")
                Else
                    virg = True
                End If
                str1.Append("@" & colName.fieldName)
            Next

            If _colIdentityName <> "" Then
                str1.Append(");SELECT SCOPE_IDENTITY();")
            Else
                str1.Append(");")
            End If

            _cmdIns.CommandText = str1.ToString

            _cmdInsToRefresh = False
        Else
            ndRefreshParametersValue(_cmdIns, enQueryType.insert)
        End If

        ' The scalar result, from the appended identity select, becomes the returned identity.
        If _colIdentityName <> "" Then
            queryRis.identity = _DbCommand.ndExeScalar(_cmdIns)
        Else
            ' Without an identity the scalar is discarded and identity stays -1; nRecordUpdated is
            ' left at 0 for inserts.
            _DbCommand.ndExeScalar(_cmdIns)
        End If
        Return queryRis
    End Function
    ''' <summary>
    ''' The insert runs only when the update affected zero rows, and its result replaces the
    ''' update's; queryType tells the caller which one ran.
    ''' </summary>
    Function ndExeUpsert() As clsDbMdbRowQueryRis
        Dim ris As New clsDbMdbRowQueryRis

        ris = Me.ndExeUpdate

        If ris.nRecordUpdated = 0 Then
            ris = Me.ndExeInsert
        End If
        Return ris
    End Function

    ''' <summary>
    ''' Skips exactly the columns that were left out when each command was built, so every remaining
    ''' name has a parameter in the cached command.
    ''' </summary>
    Private Sub ndRefreshParametersValue(ByVal cmdToRefresh As OleDb.OleDbCommand, queryType As enQueryType)
        For Each param As clsPar In _lstPar.Values
            If param.isIdentity AndAlso queryType = enQueryType.insert Then
                Continue For
            End If
            ' The update command has no parameters for excluded columns that are not keys.
            If queryType = enQueryType.update AndAlso Not param.isKey AndAlso (param.isIdentity OrElse param.flgExcludeFromUpdate) Then
                Continue For
            End If
            cmdToRefresh.Parameters(param.fieldName).Value = param.mdbParameter.Value
        Next
    End Sub
    ''' <summary>
    ''' Per-column flags plus an OleDbParameter used as a typed value holder; commands get their own
    ''' parameters, into which this value is copied.
    ''' </summary>
    Class clsPar
        Public fieldName As String
        Public isKey As Boolean = False
        Public isIdentity As Boolean = False
        Public flgExcludeFromUpdate As Boolean = False
        Public mdbParameter As OleDb.OleDbParameter
        Sub New(fieldName As String, isKey As Boolean, isIdentity As Boolean, flgExcludeFromUpdate As Boolean, mdbParameter As OleDb.OleDbParameter)
            Me.fieldName = fieldName
            Me.isKey = isKey
            Me.isIdentity = isIdentity
            Me.flgExcludeFromUpdate = flgExcludeFromUpdate
            Me.mdbParameter = mdbParameter
        End Sub
    End Class

    ''' <summary>
    ''' identity stays -1 unless an identity value was read back.
    ''' </summary>
    Class clsDbMdbRowQueryRis
        Public identity As Long = -1
        Public queryType As enQueryType
        Public nRecordUpdated As Integer
    End Class

    Enum enQueryType
        update = 1
        insert = 2
    End Enum

End Class
