Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

Namespace nsGen
Public Module _object

#Region "ndIsLess"
    ''' <summary>
    ''' Restituisce true se il primo ogetto è minore del secondo oggetto o se il primo oggetto è nullo mentre il secondo no
    ''' </summary>
    ''' <param name="obj1">Primo oggetto da confrontare</param>
    ''' <param name="obj2">Secondo oggetto da confrontare</param>
    ''' <param name="caseInsensitive">Indica se ignorare la differenza tra maiuscole e minuscole</param>
    <Obsolete("ndIsLess", False)>
    Public Function fnLessDbObject(ByVal obj1 As Object, ByVal obj2 As Object, ByVal caseInsensitive As Boolean) As Boolean
        ' Nothing is treated like DBNull, so both kinds of null sort before every value.
        If IsNothing(obj1) = True Then
            obj1 = DBNull.Value
        End If

        If IsNothing(obj2) = True Then
            obj2 = DBNull.Value
        End If

        ' Two nulls are not less than each other. A null is less than any non-null value.
        If IsDBNull(obj1) = True AndAlso IsDBNull(obj2) = True Then
            'Se entrambi sono null
            Return False
        ElseIf IsDBNull(obj1) = True AndAlso IsDBNull(obj2) = False Then
            'Se obj1 è null e obj2 no
            Return True
        ElseIf IsDBNull(obj1) = False AndAlso IsDBNull(obj2) = True Then
            'Se obj2 è null e obj1 no
            Return False
        Else
            'Se nessuno dei due è a null
            If TypeOf (obj1) Is String AndAlso TypeOf (obj2) Is String Then
                ' String.Compare with ignoreCase True compares using the current culture.
                If caseInsensitive = True Then
                    If String.Compare(CStr(obj1), CStr(obj2), True) < 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    ' The plain < operator follows the Option Compare setting in effect.
                    Return CStr(obj1) < CStr(obj2)
                End If
            ElseIf TypeOf (obj1) Is Date AndAlso TypeOf (obj2) Is Date Then
                Return CDate(obj1) < CDate(obj2)
            ElseIf TypeOf (obj1) Is Boolean AndAlso TypeOf (obj2) Is Boolean Then
                ' VB compares True as -1, so True < False is True here.
                Return CBool(obj1) < CBool(obj2)
            ElseIf TypeOf (obj1) Is Byte AndAlso TypeOf (obj2) Is Byte Then
                Return CByte(obj1) < CByte(obj2)
            ElseIf TypeOf (obj1) Is Int16 AndAlso TypeOf (obj2) Is Int16 Then
                Return CShort(obj1) < CShort(obj2)
            ElseIf TypeOf (obj1) Is Int32 AndAlso TypeOf (obj2) Is Int32 Then
                Return CInt(obj1) < CInt(obj2)
            ElseIf TypeOf (obj1) Is Int64 AndAlso TypeOf (obj2) Is Int64 Then
                Return CLng(obj1) < CLng(obj2)
            ElseIf TypeOf (obj1) Is Single AndAlso TypeOf (obj2) Is Single Then
                Return CSng(obj1) < CSng(obj2)
            ElseIf TypeOf (obj1) Is Double AndAlso TypeOf (obj2) Is Double Then
                Return CDbl(obj1) < CDbl(obj2)
            ElseIf TypeOf (obj1) Is Decimal AndAlso TypeOf (obj2) Is Decimal Then
                Return CDec(obj1) < CDec(obj2)
            ElseIf TypeOf (obj1) Is Byte() AndAlso TypeOf (obj2) Is Byte() Then
                Dim byt1() As Byte
                Dim byt2() As Byte

                byt1 = CType(obj1, Byte())
                byt2 = CType(obj2, Byte())

                ' Byte arrays are ordered by length only. Two arrays of the same length are never
                ' less than each other, whatever their content.
                Return byt1.Length < byt2.Length
            Else
                Throw New Exception("La funzione isLessDbObject non supporta il tipo " & obj1.GetType().Name)
            End If
        End If
    End Function
#End Region

#Region "ndCompare"
    ''' <summary>
    ''' Restituisce -1 se obj1 &lt; obj2, 0 se obj1 = obj2, 1 se obj1 &gt; obj2
    ''' </summary>
    ''' <param name="obj1">Primo oggetto da confrontare</param>
    ''' <param name="obj2">Secondo oggetto da confrontare</param>
    ''' <param name="caseInsensitive">Indica se ignorare la differenza tra maiuscole e minuscole</param>
    <Obsolete("ndCompare", False)>
    Public Function fnCompareDbObject(ByVal obj1 As Object, ByVal obj2 As Object, ByVal caseInsensitive As Boolean) As Integer
        ' Equality is tested first. Anything that is neither equal nor less returns 1, including
        ' pairs that fnLessDbObject does not check.
        If ns._object.ndIsEqual(obj1, obj2, caseInsensitive) = True Then
            Return 0
        ElseIf fnLessDbObject(obj1, obj2, caseInsensitive) = True Then
            Return -1
        Else
            Return 1
        End If
    End Function
#End Region

#Region "Serialize"
    ''' <summary>
    ''' Serializza un oggetto utilizzando il binaryFormatter
    ''' </summary>
    ''' <param name="obj">Oggetto da serializzare</param>
    <Obsolete("ndSerialize", True)>
    Public Function fnSerialize(ByVal obj As Object) As Byte()
        Dim bin As BinaryFormatter
        Dim ms As MemoryStream

        bin = New BinaryFormatter()
        ms = New MemoryStream
        ' obj and everything it references must be serializable, otherwise Serialize throws.
        bin.Serialize(ms, obj)

        Return ms.ToArray
    End Function
#End Region
End Module
End Namespace
