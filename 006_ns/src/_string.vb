Imports System.Web
Imports System.Runtime.InteropServices
Imports System.Text

Public Module _string

    ''' <summary>
    ''' Restituisce la parte di strings a sinistra di strMatch escluso il match. Se strMatch non è trovato, restituisce tutta la stringa
    ''' </summary>
    ''' <param name="str"></param>
    ''' <param name="strMatch"></param>
    ''' <param name="blnCaseSensitive"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndLeft(str As String, strMatch As String, blnCaseSensitive As Boolean) As String
        Dim index As Integer
        If blnCaseSensitive Then
            ' An empty strMatch is found at 0, so the result is "".
            index = str.IndexOf(strMatch)
        Else
            index = str.IndexOf(strMatch, StringComparison.OrdinalIgnoreCase)
        End If
        If index = -1 Then
            Return str
        End If
        Return str.Substring(0, index)
    End Function

    ''' <summary>
    ''' Restituisce la parte di strings compresa tra strMatchI e strMatchF escluso i match. Se entrambi i match
    ''' non vengono trovati restituisce una stringa vuota. Se viene trovato il primo e non il secondo, restituisce 
    ''' tutta la stringa se non vuota
    ''' </summary>
    ''' <param name="str"></param>
    ''' <param name="strMatchI"></param>
    ''' <param name="strMatchF"></param>
    ''' <param name="blnCaseSensitive"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndSubstring(str As String, strMatchI As String, strMatchF As String, blnCaseSensitive As Boolean) As String
        Dim index As Integer
        If blnCaseSensitive Then
            index = str.IndexOf(strMatchI)
        Else
            index = str.IndexOf(strMatchI, StringComparison.OrdinalIgnoreCase)
        End If
        If index = -1 Then
            Return ""
        Else
            ' Takes the text after the first strMatchI up to strMatchF: "x[ab]y" with "[" and "]"
            ' gives "ab". If strMatchF is absent, the whole rest is returned.
            Return ndLeft(str.Substring(index + strMatchI.Length), strMatchF, blnCaseSensitive)
        End If
    End Function

    ''' <summary>
    ''' Ripete una stringa per "n" volte
    ''' </summary>
    ''' <param name="str"></param>
    ''' <param name="n"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Function ndRepeat(str As String, n As Integer) As String
        ' An n of 0 gives "". A negative n with a non-empty str makes the capacity negative and
        ' throws.
        Dim s As New StringBuilder(str.Length * n)
        For I As Integer = 0 To n - 1
            s.Append(str)
        Next
        Return s.ToString
    End Function

#Region "byte array"

    ''' <summary>
    ''' Restituisce un byte array ascii della stringa c
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndToByteArray(str As String, Optional textEncoding As ndEnum.enTextEncoding = ndEnum.enTextEncoding.ASCII) As Byte()
        Select Case textEncoding
            Case ndEnum.enTextEncoding.ASCII
                ' Encoding.ASCII turns characters above 127 into "?", so such text cannot be
                ' recovered.
                Return System.Text.Encoding.ASCII.GetBytes(str)
            Case ndEnum.enTextEncoding.UTF8
                Return System.Text.Encoding.UTF8.GetBytes(str)
            Case ndEnum.enTextEncoding.UTF16
                Return System.Text.Encoding.Unicode.GetBytes(str)
            Case Else
                Throw New Exception("Formato non supportato dalla funzione ndToByteArray")
        End Select
    End Function

    ''' <summary>
    ''' Crittografa una stringa utilizzando le chiavi di default
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks>Utilizza il formato UTF-8</remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndCrypt(str As String) As Byte()
        Return ndCrypt(str, costanti.k2, costanti.i2)
    End Function

    ''' <summary>
    ''' Crittografa una stringa 
    ''' </summary>
    ''' <param name="str"></param>
    ''' <param name="k">Chiave</param>
    ''' <param name="i">Vettore d'inizializzazione</param>
    ''' <returns></returns>
    ''' <remarks>Utilizza il formato UTF-8, che per un testo ASCII dà gli stessi byte</remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndCrypt(str As String, k() As Byte, i() As Byte) As Byte()
        Dim c() As Byte = ndToByteArray(str, ndEnum.enTextEncoding.UTF8)
        Return _byteArray.ndCrypt(c, k, i)
    End Function

    ''' <summary>
    ''' Conversione della stringa in base64 in un byte array
    ''' </summary>
    ''' <param name="code"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Function ndToByteFromCodeString(code As String) As Byte()
        ' Dashes only separate groups. The remaining length must be even, as an odd count fails on
        ' the last pair.
        code = code.Replace("-", "")
        Dim b(code.Length \ 2 - 1) As Byte
        Dim conv(255) As Byte
        For I As Integer = 0 To costanti.caratteriFacili.Length - 1
            conv(Asc(costanti.caratteriFacili(I))) = CByte(I)
        Next
        For I As Integer = 0 To code.Length - 1 Step 2
            ' Each pair becomes one byte: the position of the second character in
            ' costanti.caratteriFacili times 16, plus the position of the first. Positions 3 then
            ' 10 give 10*16+3 = 163. Characters not in the table count as 0.
            Dim c1 As Byte = conv(Asc(code(I)))
            Dim c2 As Byte = conv(Asc(code(I + 1)))
            b(I \ 2) = c2 * 16 + c1
        Next
        Return b
    End Function

    ''' <summary>
    ''' Conversione della stringa in base64String in un byte array
    ''' </summary>
    ''' <param name="base64String"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Function ndToByteFromBase64String(base64String As String) As Byte()
        Return System.Convert.FromBase64String(base64String)
    End Function
#End Region

#Region "ndIsInList"

    ''' <summary>
    ''' Verifica se "str" è presente nella lista strArray in modo case insensitive
    ''' </summary>
    ''' <param name="str"></param>
    ''' <param name="strArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndIsInList(str As String, blnIgnoreCase As Boolean, ParamArray strArray() As String) As Boolean
        ' Nothing for either str or the list returns False instead of throwing.
        If IsNothing(strArray) OrElse IsNothing(str) Then
            Return False
        Else
            Return strArray.ndContains(str, blnIgnoreCase)
        End If
    End Function

    ''' <summary>
    ''' Verifica se "str" è presente nella lista strArray in modo case insensitive
    ''' </summary>
    ''' <param name="str"></param>
    ''' <param name="strArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndIsInList(str As String, ParamArray strArray() As String) As Boolean
        ' This overload always ignores case.
        Return ndIsInList(str, True, strArray)
    End Function

#End Region

    ''' <summary>
    ''' Conversione di lstPar in un dic
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    ''' <param name="lstPar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension(), System.CLSCompliant(False)>
    Function ndToDictionary(key As String, value As Object, ParamArray lstPar() As Object) As Generic.Dictionary(Of String, Object)
        Dim dic As New Generic.Dictionary(Of String, Object)(New ndGen.clsCaseInsensitiveEqualityComparer)
        dic.Add(key, value)
        ' lstPar alternates names and values, so ("x",2,"y",3) adds two entries after key. An odd
        ' count throws on the missing value, and a non-string name throws InvalidCastException. A
        ' name repeated under the comparer throws ArgumentException from Add.
        For I As Integer = 0 To lstPar.Length - 1 Step 2
            dic.Add(DirectCast(lstPar(I), String), lstPar(I + 1))
        Next
        Return dic
    End Function

    ''' <summary>
    ''' Conversione di lstPar in un dic
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    ''' <param name="lstPar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Function ndToDictionaryOfT(Of T)(key As String, value As T, ParamArray lstPar() As Object) As Generic.Dictionary(Of String, T)
        Dim dic As New Generic.Dictionary(Of String, T)(New ndGen.clsCaseInsensitiveEqualityComparer)
        dic.Add(key, value)
        For I As Integer = 0 To lstPar.Length - 1 Step 2
            ' Each value must already be a T, because DirectCast does not convert: a boxed Integer
            ' where T is Long throws.
            dic.Add(DirectCast(lstPar(I), String), DirectCast(lstPar(I + 1), T))
        Next
        Return dic
    End Function

    ''' <summary>
    ''' Conversione di lstPar in un dic
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Function ndToDictionary(key As String) As Generic.Dictionary(Of String, Object)
        Dim dic As New Generic.Dictionary(Of String, Object)(New ndGen.clsCaseInsensitiveEqualityComparer)
        Return dic
    End Function

    ''' <summary>
    ''' Dividi la stringa utilizzando separator senza elimiare stringe vuote
    ''' </summary>
    ''' <param name="str"></param>
    ''' <param name="blnIgnoreCase"></param>
    ''' <param name="separator"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Function ndSplit(str As String, blnIgnoreCase As Boolean, typeSlitCut As enSplitTypeCut, ParamArray separator() As String) As Generic.List(Of String)
        Dim lst As New Generic.List(Of String)
        ' Nothing or empty input gives an empty list, not a list holding one empty item.
        If _object.nvl(str, "") = "" Then
            Return lst
        End If
        Dim startIndex As Integer = 0
        Dim indexFound(separator.Length - 1) As Integer
        Dim separatorLen(separator.Length - 1) As Integer
        Dim StringComparison As StringComparison = IIf(blnIgnoreCase,
                                                       StringComparison.OrdinalIgnoreCase,
                                                       StringComparison.Ordinal)
        ' Separators must be non-empty, since a zero-length match would leave startIndex where it
        ' was.
        For I As Integer = 0 To separator.Length - 1
            separatorLen(I) = separator(I).Length
        Next
        Dim lunghezza As Integer = str.Length
        Do
            Dim min As Integer = Integer.MaxValue
            Dim minIndexSep As Integer = -1
            For K As Integer = 0 To separator.Length - 1
                ' A cached position is searched again only on the first pass or once it lies
                ' before startIndex. A -1 is kept, since a separator missing from here on stays
                ' missing.
                If startIndex = 0 OrElse (indexFound(K) > -1 AndAlso indexFound(K) < startIndex) Then
                    indexFound(K) = str.IndexOf(separator(K), startIndex, StringComparison)
                End If
                ' Each step cuts at the earliest separator. On a tie the separator listed first
                ' wins, because of the strict less-than.
                If indexFound(K) > -1 AndAlso indexFound(K) < min Then
                    min = indexFound(K)
                    minIndexSep = K
                End If
            Next
            If min = Integer.MaxValue Then
                lst.Add(str.Substring(startIndex))
                Exit Do
            Else
                Select Case typeSlitCut
                    Case enSplitTypeCut.remove 'Elimina il separatore
                        lst.Add(str.Substring(startIndex, min - startIndex))
                    ' The separator stays at the end of its piece, so "a,b" gives "a," and "b".
                    Case enSplitTypeCut.mantainBefore 'Mantieni il separatore
                        lst.Add(str.Substring(startIndex, min - startIndex + separatorLen(minIndexSep)))
                End Select
                startIndex = min + separatorLen(minIndexSep)
                ' When the last separator ends the string no trailing empty piece is added: "a,b,"
                ' gives "a","b", while "a,,b" gives "a","","b".
                If startIndex = lunghezza Then
                    Exit Do
                End If
            End If
        Loop
        Return lst
    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function ndGetEncodedForm(urlEncoded As String, Encoding As System.Text.Encoding) As System.Collections.Specialized.NameValueCollection
        Dim nvc As New Collections.Specialized.NameValueCollection
        If _object.nvl(urlEncoded, "") = "" Then
            'Killo Se capitava nella parte dopo o nella madia, si andava in eccezione
            Return nvc
        End If

        ' Empty segments, as in "a=1&&b=2", are skipped.
        Dim splitUrl = urlEncoded.Split(New String() {"&"}, StringSplitOptions.RemoveEmptyEntries)

        For Each key In splitUrl
            ' The split keeps at most two parts, so "a=b=c" gives key "a" and value "b=c". Because
            ' empty parts are dropped, "a" and "a=" both give a Nothing value.
            Dim splitKey = key.Split(New String() {"="}, 2, StringSplitOptions.RemoveEmptyEntries)
            Dim encodedkey = HttpUtility.UrlDecode(splitKey(0), Encoding)
            Dim encodedvalue
            If splitKey.Length > 1 Then
                encodedvalue = HttpUtility.UrlDecode(splitKey(1), Encoding)
            Else
                encodedvalue = Nothing
            End If
            ' Add appends rather than replaces, so "a=1&a=2" reads back as "1,2".
            nvc.Add(encodedkey, encodedvalue)
        Next

        Return nvc
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Function ndHtmlEncode(str As String, Optional flgReplaceCrLf As Boolean = True) As String
        Return ndHtml.ndHtmlEncode(str, flgReplaceCrLf)
    End Function


#Region "enums e funzioni private"

    Enum enSplitTypeCut
        remove = 0
        mantainBefore = 1
    End Enum

#Region "funzioni private"

#Region "byte array"

    ''' <summary>
    ''' Conversione del carattere in base 16
    ''' </summary>
    ''' <param name="b"></param>
    ''' <returns></returns>
    ''' <remarks>"A".."9"</remarks>
    Private Function CarattereToByte(b As Char) As Byte
        Select Case Asc(b) - Asc("0")
            Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9
                Return Asc(b) - Asc("0")
            Case Asc("A") - Asc("0")
                Return 10
            Case Asc("C") - Asc("0")
                Return 11
            Case Asc("E") - Asc("0")
                Return 12
            Case Asc("F") - Asc("0")
                Return 13
            Case Asc("H") - Asc("0")
                Return 14
            Case Asc("I") - Asc("0")
                Return 15
        End Select
    End Function

#End Region

#End Region

#End Region

#Region "JSON"

    ''' <summary>
    ''' Deserializzazione da JSON
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="jsonString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndJsonDeserialize(Of T)(jsonString As String) As T
        Dim js = ndHtml.ndJsonSerializer
        Return js.Deserialize(Of T)(jsonString)
    End Function

    ''' <summary>
    ''' Deserializzazione da JSON
    ''' </summary>
    ''' <param name="jsonString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndJsonDeserialize(jsonString As String) As Object
        Dim js = ndHtml.ndJsonSerializer
        Return js.DeserializeObject(jsonString)
    End Function
    ''' <summary>
    ''' Serializzazione in JSON
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndJsonSerialize(str As String) As String
        Dim js = ndHtml.ndJsonSerializer
        Return js.Serialize(str)
    End Function
#End Region


End Module
