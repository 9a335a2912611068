''' <summary>
''' The rest of clsDb: the calls without a transaction open their own connection, and the calls on a
''' command run it on the command's connection, or on a new one when it has none.
''' </summary>
Partial Public MustInherit Class clsDb(Of _
T1 As System.Data.Common.DbConnection, _
T2 As System.Data.Common.DbTransaction, _
T3 As System.Data.Common.DbCommand, _
T4 As System.Data.Common.DbParameter)

    ''' <summary>
    ''' Each text overload opens its own connection with ndOpenCn and Using closes it even though
    ''' Return is inside the block, so these calls never see an open transaction.
    ''' </summary>
    Public Function ndExeDR(ByVal qry As String) As DataRow Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeDR
        Using cn = ndOpenCn()
            Return _DbConnection.ndExeDR(cn, qry)
        End Using
    End Function

    ''' <summary>
    ''' The command overloads all go through ndExeOnCn, which decides which connection runs them.
    ''' </summary>
    Public Function ndExeDR(ByVal cmd As T3) As DataRow Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeDR
        Return ndExeOnCn(cmd, Function(c) _DbCommand.ndExeDR(c))
    End Function

    Public Function ndExeDT(ByVal qry As String) As DataTable Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeDT
        Using cn = ndOpenCn()
            Return _DbConnection.ndExeDT(cn, qry)
        End Using
    End Function

    Public Function ndExeDT(ByVal cmd As T3) As DataTable Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeDT
        Return ndExeOnCn(cmd, Function(c) _DbCommand.ndExeDT(c))
    End Function

    Public Function ndExeNonQuery(ByVal qry As String) As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeNonQuery
        Using cn = ndOpenCn()
            Return _DbConnection.ndExeNonQuery(cn, qry)
        End Using
    End Function

    Public Function ndExeNonQuery(ByVal cmd As T3) As Integer Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeNonQuery
        Return ndExeOnCn(cmd, Function(c) _DbCommand.ndExeNonQuery(c))
    End Function

    Public Function ndExeScalar(ByVal qry As String) As Object Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeScalar
        Using cn = ndOpenCn()
            Return _DbConnection.ndExeScalar(cn, qry)
        End Using
    End Function

    Public Function ndExeScalar(ByVal cmd As T3) As Object Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeScalar
        Return ndExeOnCn(cmd, Function(c) _DbCommand.ndExeScalar(c))
    End Function

    ''' <summary>
    ''' The rows go into ris, the list the caller passes; par may be Nothing for a query without
    ''' parameters.
    ''' </summary>
    Public Sub ndExeReader(ByVal ris As List(Of Object()), ByVal sql As String, ByVal par As T4()) Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeReader
        Using cn = ndOpenCn()
            Dim cmd = cn.CreateCommand
            cmd.CommandText = sql
            If Not IsNothing(par) Then cmd.Parameters.AddRange(par)
            _DbCommand.ndExeReader(cmd, ris)
        End Using
    End Sub

    Public Sub ndExeReader(ByVal ris As List(Of Object()), ByVal cmd As T3) Implements ndDb.iDb(Of T1, T2, T3, T4).ndExeReader
        ' The lambda returns Nothing only because ndExeOnCn expects a Func returning Object; the
        ' result is in ris.
        ndExeOnCn(cmd, Function(c)
                           _DbCommand.ndExeReader(c, ris)
                           Return Nothing
                       End Function)
    End Sub

    ''' <summary>
    ''' The schema of the query's result (hidden columns left out), read without running it.
    ''' </summary>
    Public Function ndGetSchema(ByVal sql As String) As ndDb.iDb(Of T1, T2, T3, T4).iGetSchemaRis Implements ndDb.iDb(Of T1, T2, T3, T4).ndGetSchema
        Using cn = ndOpenCn()
            Dim cmd = cn.CreateCommand
            cmd.CommandText = sql
            ' SchemaOnly returns the column description without reading rows, and KeyInfo adds the
            ' key information to the schema table passed to clsGetSchemaRis.
            Using rd = cmd.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                Return New clsGetSchemaRis(rd.GetSchemaTable)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A command that already has a connection, such as one in a transaction, runs on it as it is,
    ''' and that connection has to be open. Otherwise a new connection is lent for this call only
    ''' and detached in Finally, so the command does not keep a disposed connection and can be run
    ''' again.
    ''' </summary>
    Private Function ndExeOnCn(ByVal cmd As T3, ByVal exe As Func(Of T3, Object)) As Object
        If Not IsNothing(cmd.Connection) Then Return exe(cmd)
        Using cn = ndOpenCn()
            cmd.Connection = cn
            Try
                Return exe(cmd)
            Finally
                cmd.Connection = Nothing
            End Try
        End Using
    End Function

    Partial Public MustInherit Class clsInfo
        ''' <summary>
        ''' Reads the provider's data types (GetSchema("DataTypes")): name, .NET type and provider type.
        ''' </summary>
        Public Sub ndLoadDataTypesInfo() Implements ndDb.iDb(Of T1, T2, T3, T4).iInfo.ndLoadDataTypesInfo
            ' The list is built locally and stored in _dataTypes only at the end, so a failure
            ' while reading leaves the previous array in place.
            Dim l As New List(Of clsInfoDataType)
            Using cn As T1 = ndDb.ndOpenCn
                For Each dr As DataRow In cn.GetSchema("DataTypes").Rows
                    ' One entry for each row of the provider's DataTypes collection, in the order
                    ' the provider returns them.
                    l.Add(New clsInfoDataType(dr("TypeName"), dr("DataType"), dr("ProviderDbType")))
                Next
            End Using
            _dataTypes = l.ToArray
        End Sub
    End Class
End Class
