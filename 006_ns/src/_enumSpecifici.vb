''' <summary>
''' Translates SqlDbType values into the project's broad type categories and into CLR types. It also
''' resolves CLR types from short names and turns object-type flags into object-type codes. Every
''' function throws a plain Exception for any input it does not list, rather than returning a
''' default. The categories match the ones that _type.ndGetTypeCategory gives for CLR types, so a
''' column type and the matching value type fall into the same group.
''' </summary>
Public Module _enumSpecifici

    ''' <summary>
    ''' Groups the handled SqlDbType values into categories: Xml counts as text and Bit as boolean.
    ''' UniqueIdentifier, Variant, Timestamp, Udt and Structured are not listed, so they reach the
    ''' exception.
    ''' </summary>
    Public Function ndGetTypeCategory(ByVal sqlDbType As SqlDbType) As ndEnum.enTypeCategory

        Select Case sqlDbType
            Case SqlDbType.Char, SqlDbType.NChar, SqlDbType.NText, SqlDbType.NVarChar, _
                 SqlDbType.Text, SqlDbType.VarChar
                Return ndEnum.enTypeCategory.testo

            Case SqlDbType.BigInt, SqlDbType.Int, SqlDbType.SmallInt, SqlDbType.TinyInt
                Return ndEnum.enTypeCategory.numeroIntero

            Case SqlDbType.Decimal, SqlDbType.Money, SqlDbType.SmallMoney, SqlDbType.Float, SqlDbType.Real
                Return ndEnum.enTypeCategory.numeroDecimale

            Case SqlDbType.Date, SqlDbType.DateTime, SqlDbType.DateTime2, SqlDbType.SmallDateTime, SqlDbType.DateTimeOffset
                Return ndEnum.enTypeCategory.data

            Case SqlDbType.Time
                Return ndEnum.enTypeCategory.ora

            Case SqlDbType.Bit
                Return ndEnum.enTypeCategory.booleano

            Case SqlDbType.Binary, SqlDbType.Image, SqlDbType.VarBinary
                Return ndEnum.enTypeCategory.binario

            Case SqlDbType.Xml
                Return ndEnum.enTypeCategory.testo

            Case Else
                Throw New Exception("Tipo non gestito")
        End Select

    End Function
    ''' <summary>
    ''' Maps each listed SqlDbType to the CLR type that holds its values, such as TinyInt to Byte,
    ''' Time to TimeSpan and the binary kinds to Byte(). Xml and UniqueIdentifier are not listed
    ''' here, so they throw.
    ''' </summary>
    Public Function ndGetType(ByVal sqlDbType As SqlDbType) As Type

        Select Case sqlDbType
            Case SqlDbType.Bit : Return GetType(Boolean)

            Case SqlDbType.BigInt : Return GetType(Int64)
            Case SqlDbType.Int : Return GetType(Int32)
            Case SqlDbType.SmallInt : Return GetType(Int16)
            Case SqlDbType.TinyInt : Return GetType(Byte)

            Case SqlDbType.Float : Return GetType(Double)
            Case SqlDbType.Real : Return GetType(Single)

            Case SqlDbType.Decimal, SqlDbType.Money, SqlDbType.SmallMoney : Return GetType(Decimal)

            Case SqlDbType.Char, SqlDbType.NChar, SqlDbType.NText, SqlDbType.NVarChar, _
                 SqlDbType.Text, SqlDbType.VarChar : Return GetType(String)

            Case SqlDbType.Date, SqlDbType.DateTime, SqlDbType.DateTime2, SqlDbType.SmallDateTime : Return GetType(DateTime)
            Case SqlDbType.Time : Return GetType(TimeSpan)
            Case SqlDbType.DateTimeOffset : Return GetType(DateTimeOffset)

            Case SqlDbType.Binary, SqlDbType.Image, SqlDbType.VarBinary : Return GetType(Byte())

            Case Else
                Throw New Exception("Tipo non gestito")
        End Select

    End Function
    ''' <summary>
    ''' Prefixes "system." and looks the name up case-insensitively without throwing. For example,
    ''' "int32" resolves to System.Int32, while a VB keyword such as "Integer" finds nothing and
    ''' reaches the exception. Type.GetType searches only the core library and the calling assembly
    ''' for a name without an assembly part.
    ''' </summary>
    Public Function ndGetType(ByVal strType As String) As Type

        ndGetType = Type.GetType("system." & strType, False, True)
        If IsNothing(ndGetType) Then
            Throw New Exception("Tipo " & strType & " non gestito dalla procedura 'ndGetType'")
        End If

    End Function

    ''' <summary>
    ''' Each recognised flag is subtracted from objectType as it is translated, so anything left at
    ''' the end is an unsupported flag. For example, user_table Or view gives {"U", "V"}, and 0
    ''' gives an empty list.
    ''' </summary>
    Public Function ndToListType(ByVal objectType As clsDbSql.enObjectType) As List(Of String)

        Dim lst As New List(Of String)

        ' The And result is non-zero only when the flag is set, and VB treats that as True; so the
        ' subtraction that follows removes exactly that bit.
        If objectType And clsDbSql.enObjectType.user_table Then
            objectType -= clsDbSql.enObjectType.user_table
            lst.Add("U")
        End If
        If objectType And clsDbSql.enObjectType.view Then
            objectType -= clsDbSql.enObjectType.view
            lst.Add("V")
        End If

        If objectType <> 0 Then
            Throw New Exception("La funzione non gestisce i tipi " & objectType)
        End If

        Return lst

    End Function

End Module
