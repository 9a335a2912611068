''' <summary>
''' Puts a CLR Type into one of the categories also used for SqlDbType values: binary, boolean,
''' integer, decimal, text, date or time. The match is by exact type identity, one branch per
''' supported type, and any type not listed throws.
''' </summary>
Public Module _type

    ''' <summary>
    ''' Using Is means Nullable(Of Int32), enum types and derived types never match and reach the
    ''' exception. Char counts as text, SByte and the unsigned integers count as whole numbers, and
    ''' DateTimeOffset is not listed.
    ''' </summary>
    Public Function ndGetTypeCategory(ByVal tipo As Type) As ndEnum.enTypeCategory

        If tipo Is GetType(Byte()) Then
            Return ndEnum.enTypeCategory.binario
        ElseIf tipo Is GetType(Boolean) Then
            Return ndEnum.enTypeCategory.booleano
        ElseIf tipo Is GetType(Byte) Then
            Return ndEnum.enTypeCategory.numeroIntero
        ElseIf tipo Is GetType(Char) Then
            Return ndEnum.enTypeCategory.testo
        ElseIf tipo Is GetType(DateTime) Then
            Return ndEnum.enTypeCategory.data
        ElseIf tipo Is GetType(TimeSpan) Then
            Return ndEnum.enTypeCategory.ora
        ElseIf tipo Is GetType(Decimal) Then
            Return ndEnum.enTypeCategory.numeroDecimale
        ElseIf tipo Is GetType(Double) Then
            Return ndEnum.enTypeCategory.numeroDecimale
        ElseIf tipo Is GetType(Int16) Then
            Return ndEnum.enTypeCategory.numeroIntero
        ElseIf tipo Is GetType(Int32) Then
            Return ndEnum.enTypeCategory.numeroIntero
        ElseIf tipo Is GetType(Int64) Then
            Return ndEnum.enTypeCategory.numeroIntero
        ElseIf tipo Is GetType(SByte) Then
            Return ndEnum.enTypeCategory.numeroIntero
        ElseIf tipo Is GetType(Single) Then
            Return ndEnum.enTypeCategory.numeroDecimale
        ElseIf tipo Is GetType(String) Then
            Return ndEnum.enTypeCategory.testo
        ElseIf tipo Is GetType(UInt16) Then
            Return ndEnum.enTypeCategory.numeroIntero
        ElseIf tipo Is GetType(UInt32) Then
            Return ndEnum.enTypeCategory.numeroIntero
        ElseIf tipo Is GetType(UInt64) Then
            Return ndEnum.enTypeCategory.numeroIntero
        Else
            Throw New Exception("Tipo non gestito dalla funzione ndGetTypeCategory")
        End If

    End Function

End Module
