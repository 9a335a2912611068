''' <summary>
''' Translates column types from SQL Server (SqlDbType) and OLE DB (OleDbType), plus CLR System.Type
''' values, into the shared enType enum and into the coarser enTypeCategory groups (integer,
''' decimal, text, date, boolean, binary). The class holds no state, so its methods can be called in
''' any order. The Type overload of getCategoryFromType chains two lookups: getEnTypeFormType
''' resolves the Type to an enType, and the enType overload then assigns the category.
''' getEnTypeFormSqlDbType gives finer enType detail for SQL types than the category lookup does.
''' Every lookup ends in a Case Else or Else branch that throws a plain Exception for any input it
''' does not list.
''' </summary>
Public Class clsTypeGest

#Region "getCategoryFromType"
    ''' <summary>
    ''' Groups SQL Server types by category; any SqlDbType absent from these Case lists, such as
    ''' UniqueIdentifier or Xml, reaches Case Else and throws, so callers must only pass types they
    ''' expect to be supported.
    ''' </summary>
    Public Function getCategoryFromType(ByVal tipo As SqlDbType) As enTypeCategory
        Select Case tipo
            Case SqlDbType.BigInt, SqlDbType.Int, SqlDbType.SmallInt, SqlDbType.TinyInt
                Return enTypeCategory.numeroIntero
            Case SqlDbType.Char, SqlDbType.NChar, SqlDbType.NText, SqlDbType.NVarChar, SqlDbType.Text, SqlDbType.VarChar
                Return enTypeCategory.testo
            Case SqlDbType.Decimal, SqlDbType.Float, SqlDbType.Money, SqlDbType.Real
                Return enTypeCategory.numeroDecimale
            Case SqlDbType.Date, SqlDbType.DateTime, SqlDbType.Time, SqlDbType.SmallDateTime
                Return enTypeCategory.data
            Case SqlDbType.Bit
                Return enTypeCategory.booleano
            Case SqlDbType.Binary, SqlDbType.Image, SqlDbType.Timestamp, SqlDbType.VarBinary
                Return enTypeCategory.binario
            Case Else
                Throw New Exception("Tipo non gestito")
        End Select
    End Function

    ''' <summary>
    ''' OLE DB counterpart of the SQL lookup; only the listed members are mapped, so for example
    ''' VarWChar or BSTR columns throw rather than being treated as text.
    ''' </summary>
    Public Function getCategoryFromType(ByVal tipo As System.Data.OleDb.OleDbType) As enTypeCategory
        Select Case tipo
            Case OleDb.OleDbType.VarChar, OleDb.OleDbType.Char, OleDb.OleDbType.WChar
                Return enTypeCategory.testo
            Case OleDb.OleDbType.BigInt, OleDb.OleDbType.Integer, OleDb.OleDbType.TinyInt, OleDb.OleDbType.SmallInt, OleDb.OleDbType.UnsignedTinyInt
                Return enTypeCategory.numeroIntero
            Case OleDb.OleDbType.Numeric, OleDb.OleDbType.Decimal, OleDb.OleDbType.Double, OleDb.OleDbType.Single, OleDb.OleDbType.Currency
                Return enTypeCategory.numeroDecimale
            Case OleDb.OleDbType.Date
                Return enTypeCategory.data
            Case OleDb.OleDbType.Boolean
                Return enTypeCategory.booleano
            Case OleDb.OleDbType.Binary
                Return enTypeCategory.binario
            Case Else
                Throw New Exception("Tipo non gestito")
        End Select
    End Function

    ''' <summary>
    ''' Final step for the System.Type overload: the enType produced by getEnTypeFormType is
    ''' categorised here, so any enType member missing from these cases throws even though the Type
    ''' was recognised.
    ''' </summary>
    Public Function getCategoryFromType(ByVal tipo As enType) As enTypeCategory
        Select Case tipo
            Case enType._binary
                Return enTypeCategory.binario
            Case enType._boolean
                Return enTypeCategory.booleano
            Case enType._byte, enType._int16, enType._int32, enType._int64, enType._sByte, enType._UInt16, enType._UInt32, enType._UInt64
                Return enTypeCategory.numeroIntero
            Case enType._char, enType._string
                Return enTypeCategory.testo
            Case enType._datetime
                Return enTypeCategory.data
            Case enType._decimal, enType._single, enType._single
                Return enTypeCategory.numeroDecimale
            Case Else
                Throw New Exception("Tipo non gestito")
        End Select
    End Function

    ''' <summary>
    ''' Example: GetType(Int16) becomes enType._int16 in getEnTypeFormType and then numeroIntero
    ''' here; a Type that getEnTypeFormType does not know throws before categorisation starts.
    ''' </summary>
    Public Function getCategoryFromType(ByVal tipo As Type) As enTypeCategory
        Return Me.getCategoryFromType(Me.getEnTypeFormType(tipo))
    End Function
#End Region

#Region "getEnTypeFormSqlDbType"
    ''' <summary>
    ''' Maps each SQL type to a single enType; all listed character types collapse to _string and
    ''' all listed date and time types, including DateTimeOffset and Time, collapse to _datetime.
    ''' </summary>
    Public Function getEnTypeFormSqlDbType(ByVal tipo As SqlDbType) As enType
        Select Case tipo
            Case SqlDbType.Bit
                Return enType._boolean
            Case SqlDbType.SmallInt
                Return enType._int16
            Case SqlDbType.Int
                Return enType._int32
            Case SqlDbType.BigInt
                Return enType._int64
            Case SqlDbType.TinyInt
                Return enType._byte
            Case SqlDbType.Real
                Return enType._single
            Case SqlDbType.Float
                Return enType._single
            Case SqlDbType.Decimal, SqlDbType.Money, SqlDbType.SmallMoney
                Return enType._decimal
            Case SqlDbType.Char, SqlDbType.NChar, SqlDbType.NText, SqlDbType.NVarChar, SqlDbType.Text, SqlDbType.VarChar
                Return enType._string
            Case SqlDbType.Date, SqlDbType.DateTime, SqlDbType.DateTime2, SqlDbType.DateTimeOffset, SqlDbType.SmallDateTime, SqlDbType.Time
                Return enType._datetime
            Case SqlDbType.Binary, SqlDbType.Image, SqlDbType.Timestamp, SqlDbType.VarBinary
                Return enType._binary
            Case Else
                Throw New Exception("Tipo non gestito")
        End Select
    End Function
#End Region

#Region "getEnTypeFormType"
    ''' <summary>
    ''' Matches by exact Type identity with Is, so Nullable(Of Integer), derived types or arrays
    ''' other than Byte() do not match any branch and throw; Byte() is tested apart from Byte
    ''' because they are different Type objects.
    ''' </summary>
    Public Function getEnTypeFormType(ByVal tipo As Type) As enType
        If tipo Is GetType(Byte()) Then
            Return enType._binary
        ElseIf tipo Is GetType(Boolean) Then
            Return enType._boolean
        ElseIf tipo Is GetType(Byte) Then
            Return enType._byte
        ElseIf tipo Is GetType(Char) Then
            Return enType._char
        ElseIf tipo Is GetType(Date) Then
            Return enType._datetime
        ElseIf tipo Is GetType(Decimal) Then
            Return enType._decimal
        ElseIf tipo Is GetType(Double) Then
            Return enType._single
        ElseIf tipo Is GetType(Int16) Then
            Return enType._int16
        ElseIf tipo Is GetType(Int32) Then
            Return enType._int32
        ElseIf tipo Is GetType(Int64) Then
            Return enType._int64
        ElseIf tipo Is GetType(SByte) Then
            Return enType._sByte
        ElseIf tipo Is GetType(Single) Then
            Return enType._single
        ElseIf tipo Is GetType(String) Then
            Return enType._string
        ElseIf tipo Is GetType(UInt16) Then
            Return enType._UInt16
        ElseIf tipo Is GetType(UInt32) Then
            Return enType._UInt32
        ElseIf tipo Is GetType(UInt64) Then
            Return enType._UInt64
        Else
            Throw New Exception("Tipo non gestito")
        End If
    End Function
#End Region

End Class
