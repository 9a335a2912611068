''' <summary>
''' Handles nullable field values by treating Nothing and DBNull alike, compares them and checks
''' whether they hold a value, and turns objects into bytes or JSON. ndIsEqual and ndIsLess both
''' first turn Nothing into DBNull and settle the cases where a side is null. They then pick a
''' branch from the runtime type of obj1 and cast obj2 to that same type. ndCompare calls them in
''' that order to produce -1, 0 or 1. ndHasValue uses the same set of supported types and throws on
''' any other type.
''' </summary>
Public Module _object

    ''' <summary>
    ''' Se il parametro items è undefined/Nothing/nulla viene restituito il parametro nvlItems, altrimenti item stesso.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <param name="nvlItem"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function nvl(item As Object, nvlItem As Object) As Object
        ' Both forms count as missing, so a database null read from a DataRow also gets the
        ' fallback; for example nvl(DBNull.Value, "") returns "".
        If IsNothing(item) OrElse IsDBNull(item) Then
            Return nvlItem
        End If
        Return item
    End Function
    ''' <summary>
    ''' Verifica se due campi sono uguali a prescindere dal tipo
    ''' </summary>
    ''' <param name="obj1"></param>
    ''' <param name="obj2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndIsEqual(obj1 As Object, obj2 As Object, caseInsensitive As Boolean) As Boolean
        ' Turning Nothing into DBNull lets the three null branches below treat both kinds of
        ' missing value the same way.
        If IsNothing(obj1) Then
            obj1 = DBNull.Value
        End If
        If IsNothing(obj2) Then
            obj2 = DBNull.Value
        End If

        ' Two missing values are equal, and exactly one missing value makes the pair unequal, so
        ' the casts further down never see DBNull.
        If IsDBNull(obj1) AndAlso IsDBNull(obj2) Then
            Return True
        ElseIf Not IsDBNull(obj1) AndAlso IsDBNull(obj2) Then
            Return False
        ElseIf IsDBNull(obj1) AndAlso Not IsDBNull(obj2) Then
            Return False
        End If

        ' The branch depends only on obj1's type and obj2 is cast to that type, so a boxed Int32
        ' paired with a boxed Int64 raises InvalidCastException rather than being compared by
        ' value.
        If TypeOf (obj1) Is String Then
            If caseInsensitive Then
                ' OrdinalIgnoreCase compares code units without case and without culture rules, so
                ' "abc" matches "ABC".
                Return DirectCast(obj1, String).Equals(DirectCast(obj2, String), StringComparison.OrdinalIgnoreCase)
            Else
                Return DirectCast(obj1, String) = DirectCast(obj2, String)
            End If
        ElseIf TypeOf (obj1) Is DateTime Then
            Return DirectCast(obj1, DateTime) = DirectCast(obj2, DateTime)
        ElseIf TypeOf (obj1) Is TimeSpan Then
            Return DirectCast(obj1, TimeSpan) = DirectCast(obj2, TimeSpan)
        ElseIf TypeOf (obj1) Is Boolean Then
            Return DirectCast(obj1, Boolean) = DirectCast(obj2, Boolean)
        ElseIf TypeOf (obj1) Is Byte Then
            Return DirectCast(obj1, Byte) = DirectCast(obj2, Byte)
        ElseIf TypeOf (obj1) Is Int16 Then
            Return DirectCast(obj1, Int16) = DirectCast(obj2, Int16)
        ElseIf TypeOf (obj1) Is Int32 Then
            Return DirectCast(obj1, Int32) = DirectCast(obj2, Int32)
        ElseIf TypeOf (obj1) Is Int64 Then
            Return DirectCast(obj1, Int64) = DirectCast(obj2, Int64)
        ElseIf TypeOf (obj1) Is Single Then
            Return DirectCast(obj1, Single) = DirectCast(obj2, Single)
        ElseIf TypeOf (obj1) Is Double Then
            Return DirectCast(obj1, Double) = DirectCast(obj2, Double)
        ElseIf TypeOf (obj1) Is Decimal Then
            Return DirectCast(obj1, Decimal) = DirectCast(obj2, Decimal)
        ElseIf TypeOf (obj1) Is Byte() Then
            ' Arrays are compared by length and then element by element; {1,2} against {1,3}
            ' returns False at index 1.
            Dim b1 As Byte() = obj1
            Dim b2 As Byte() = obj2

            If b1.Length <> b2.Length Then
                Return False
            End If
            For I As Integer = 0 To b1.Length - 1
                If b1(I) <> b2(I) Then
                    Return False
                End If
            Next
            Return True
        Else
            ' Any other type, for example Guid, is rejected, and callers such as the DataRow
            ' comparison get this exception.
            Throw New Exception("La funzione ndIsEqual non supporta il tipo " + obj1.GetType.Name)
        End If
    End Function

    ''' <summary>
    ''' Compare due campi a prescindere dal tipo
    ''' </summary>
    ''' <param name="obj1"></param>
    ''' <param name="obj2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndIsLess(obj1 As Object, obj2 As Object, caseInsensitive As Boolean) As Boolean
        If IsNothing(obj1) Then
            obj1 = DBNull.Value
        End If
        If IsNothing(obj2) Then
            obj2 = DBNull.Value
        End If

        ' Under this ordering a value is less than a null and a null is never less than anything,
        ' so in ascending order nulls come after every value.
        If IsDBNull(obj1) AndAlso IsDBNull(obj2) Then
            Return False
        ElseIf Not IsDBNull(obj1) AndAlso IsDBNull(obj2) Then
            Return True
        ElseIf IsDBNull(obj1) AndAlso Not IsDBNull(obj2) Then
            Return False
        End If

        If TypeOf (obj1) Is String Then
            If caseInsensitive Then
                ' String.Compare with ignoreCase True uses current-culture rules, unlike the
                ' ordinal comparison in ndIsEqual.
                If String.Compare(obj1, obj2, True) < 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return DirectCast(obj1, String) < DirectCast(obj2, String)
            End If
        ElseIf TypeOf (obj1) Is DateTime Then
            Return CType(obj1, DateTime).CompareTo(CType(obj2, DateTime)) < 0
        ElseIf TypeOf (obj1) Is TimeSpan Then
            Return CType(obj1, TimeSpan).CompareTo(CType(obj2, TimeSpan)) < 0
        ElseIf TypeOf (obj1) Is Boolean Then
            ' VB converts True to -1 and False to 0, so the > test makes False less than True:
            ' False vs True gives 0 > -1, which is True.
            Return CType(obj1, Integer) > CType(obj2, Integer)
        ElseIf TypeOf (obj1) Is Byte Then
            Return CType(obj1, Byte) < CType(obj2, Byte)
        ElseIf TypeOf (obj1) Is Int16 Then
            Return CType(obj1, Int16) < CType(obj2, Int16)
        ElseIf TypeOf (obj1) Is Int32 Then
            Return CType(obj1, Int32) < CType(obj2, Int32)
        ElseIf TypeOf (obj1) Is Int64 Then
            Return CType(obj1, Int64) < CType(obj2, Int64)
        ElseIf TypeOf (obj1) Is Single Then
            Return CType(obj1, Single) < CType(obj2, Single)
        ElseIf TypeOf (obj1) Is Double Then
            Return CType(obj1, Double) < CType(obj2, Double)
        ElseIf TypeOf (obj1) Is Decimal Then
            Return CType(obj1, Decimal).CompareTo(CType(obj2, Decimal)) < 0
        ElseIf TypeOf (obj1) Is Byte() Then
            Dim b1 As Byte() = obj1
            Dim b2 As Byte() = obj2

            ' Byte arrays are ordered by length first, then by their first differing byte.
            If b1.Length <> b2.Length Then
                Return (b1.Length < b2.Length)
            End If
            For I As Integer = 0 To b1.Length - 1
                If b1(I) <> b2(I) Then
                    Return b1(I) < b2(I)
                End If
            Next
            ' Arrays with the same length and bytes are equal, so neither one is less.
            Return False
        Else
            Throw New Exception("La funzione ndIsLess non supporta il tipo " + obj1.GetType.Name)
        End If
    End Function

    ''' <summary>
    ''' Comparazione tra due campi
    ''' </summary>
    ''' <param name="obj1"></param>
    ''' <param name="obj2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndCompare(obj1 As Object, obj2 As Object, caseInsensitive As Boolean) As Integer
        ' Equality is checked first and ndIsLess decides the rest; 3 vs 5 gives -1, 5 vs DBNull
        ' gives -1 because values sort before nulls, and DBNull vs 5 gives 1.
        If ndIsEqual(obj1, obj2, caseInsensitive) Then
            Return 0
        End If
        If ndIsLess(obj1, obj2, caseInsensitive) Then
            Return -1
        End If
        Return 1
    End Function

#Region "ndSerialize"

    ''' <summary>
    ''' Serializzazione di un oggetto
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndSerialize(obj As Object) As Byte()
        ' BinaryFormatter writes the whole object graph, so every object it reaches must be
        ' serializable or Serialize throws.
        Dim binary As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim stream As New IO.MemoryStream()
        binary.Serialize(stream, obj)
        ' ToArray copies only the bytes that were written, whatever the stream's capacity.
        Return stream.ToArray
    End Function
#End Region

    ''' <summary>
    ''' Serializzazione in JSON di un oggetto
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndJsonSerialize(obj As Object) As String
        ' Uses the serializer that ndHtml exposes, which the JSON helpers for strings also call.
        Dim js = ndHtml.ndJsonSerializer
        Return js.Serialize(obj)
    End Function

#Region "check sui campi"

    ''' <summary>
    ''' Controlla che il campo non sia Nothing, DBNull o un campo non valorizzato
    ''' </summary>
    ''' <param name="field">Stringa, numero, data oppure array di byte</param>
    ''' <returns>False se il campo è null o non valorizzato</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndHasValue(field As Object) As Boolean
        ' Only missing values, empty strings and zero-length byte arrays count as unvalued; 0,
        ' False and DateTime.MinValue all return True.
        If IsNothing(field) OrElse IsDBNull(field) Then
            Return False
        End If
        ' Select Case True runs the first Case whose TypeOf test holds; the first four Case bodies
        ' are empty, so those types go on to Return True.
        Select Case True
            Case TypeOf (field) Is Boolean
            Case TypeOf (field) Is Byte, TypeOf (field) Is Int16, TypeOf (field) Is Int32, TypeOf (field) Is Int64
            Case TypeOf (field) Is Single, TypeOf (field) Is Double, TypeOf (field) Is Decimal
            Case TypeOf (field) Is DateTime, TypeOf (field) Is TimeSpan
                ' OK
            Case TypeOf (field) Is String
                If CType(field, String) = "" Then
                    Return False
                End If
            Case TypeOf (field) Is Byte()
                If CType(field, Byte()).Length = 0 Then
                    Return False
                End If
            Case Else
                ' Types outside this list throw instead of returning False, the same as in the
                ' comparison functions.
                Throw New Exception("La funzione campo ndHasValue non supporta il tipo " + field.GetType.Name)
        End Select
        Return True
    End Function

#End Region

End Module
