' Stand-in for SQL Server: TDS 7.4 framing, tokens and value encoding (the part of MS-TDS that SqlClient uses here).
Imports System.IO
Imports System.Numerics

''' <summary>Type of a column or parameter as TDS carries it.</summary>
Public Class Col
    Public Name As String = ""
    Public Tipo As Byte        ' TDS type code
    Public Len As Integer      ' byte length for INTN/FLTN/..., max bytes for strings and binaries (&HFFFF = max)
    Public Prec As Byte, Scale As Byte
    Public Nullable As Boolean = True
    Public Sub New(tipo As Byte, Optional len As Integer = 0, Optional prec As Byte = 0, Optional scale As Byte = 0)
        Me.Tipo = tipo : Me.Len = len : Me.Prec = prec : Me.Scale = scale
    End Sub
    ''' <summary>TDS type for a T-SQL type name (with its length in characters, -1 = max, and precision/scale).</summary>
    Public Shared Function DaTsql(t As String, len As Integer, prec As Integer, scale As Integer) As Col
        Select Case t
            Case "bit" : Return New Col(&H68, 1)
            Case "tinyint" : Return New Col(&H26, 1)
            Case "smallint" : Return New Col(&H26, 2)
            Case "int" : Return New Col(&H26, 4)
            Case "bigint" : Return New Col(&H26, 8)
            Case "real" : Return New Col(&H6D, 4)
            Case "float" : Return New Col(&H6D, 8)
            Case "decimal", "numeric" : Return New Col(&H6A, 17, CByte(If(prec > 0, prec, 18)), CByte(scale))
            ' Money and smallmoney are described here as decimal(19,4) and decimal(10,4), unlike
            ' SQL Server, which sends them as the money type in 8 or 4 bytes.
            Case "money" : Return New Col(&H6A, 17, 19, 4)
            Case "smallmoney" : Return New Col(&H6A, 17, 10, 4)
            ' Smalldatetime goes out as an 8-byte datetime, unlike SQL Server, which sends it as a
            ' 4-byte value of days and minutes.
            Case "datetime", "smalldatetime" : Return New Col(&H6F, 8)
            Case "datetime2" : Return New Col(&H2A, 0, 0, 7)
            Case "date" : Return New Col(&H28)
            Case "time" : Return New Col(&H29, 0, 0, 7)
            Case "uniqueidentifier" : Return New Col(&H24, 16)
            ' Image, timestamp and rowversion become varbinary here, unlike SQL Server, which
            ' sends image as the legacy IMAGE type and timestamp as binary(8).
            Case "binary", "varbinary", "image", "timestamp", "rowversion"
                Return New Col(&HA5, If(len > 0 AndAlso len <= 8000, len, &HFFFF))
            ' Every char, varchar, text and ntext column goes out as nvarchar, unlike SQL Server,
            ' which sends non-Unicode types as varchar and text/ntext as the legacy TEXT/NTEXT
            ' types.
            Case Else ' char, varchar, nchar, nvarchar, text, ntext and anything else as text
                Return New Col(&HE7, If(len > 0 AndAlso len <= 4000, len * 2, &HFFFF))
        End Select
    End Function
End Class

''' <summary>Reads TDS messages from a stream and writes a reply as packets.</summary>
Public Class TdsIo
    Private ReadOnly s As Stream
    Public PacketSize As Integer = 4096
    Public ResetConnection As Boolean
    Private ReadOnly outp As New MemoryStream
    Public Sub New(s As Stream)
        Me.s = s
    End Sub

    ''' <summary>Next whole message: its type and data; Nothing when the client has gone.</summary>
    Public Function Leggi(ByRef tipo As Byte) As Byte()
        Dim ms As New MemoryStream, h(7) As Byte
        ResetConnection = False
        Do
            If Not Pieno(h, 8) Then Return Nothing
            tipo = h(0)
            If (h(1) And &H8) <> 0 Then ResetConnection = True
            Dim l = (CInt(h(2)) << 8) Or h(3)
            Dim d(l - 9) As Byte
            If Not Pieno(d, l - 8) Then Return Nothing
            ms.Write(d, 0, d.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function Pieno(b() As Byte, n As Integer) As Boolean
        Dim o = 0
        While o < n
            Dim r = s.Read(b, o, n - o)
            If r <= 0 Then Return False
            o += r
        End While
        Return True
    End Function

    ''' <summary>Sends what was written since the last call as one message of the given type.</summary>
    Public Sub Invia(Optional tipo As Byte = 4)
        Dim d = outp.ToArray() : outp.SetLength(0)
        Dim o = 0, id As Byte = 1
        Do
            Dim n = Math.Min(PacketSize - 8, d.Length - o)
            ' The SPID and window bytes of the header are always 0, whereas SQL Server puts the
            ' session's SPID in bytes 4-5.
            Dim h() As Byte = {tipo, CByte(If(o + n >= d.Length, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, id, 0}
            s.Write(h, 0, 8) : s.Write(d, o, n)
            o += n : id = CByte((id + 1) And &HFF)
        Loop While o < d.Length
        s.Flush()
    End Sub

    ' ---- writing ----
    Public Sub B(ParamArray v() As Byte)
        outp.Write(v, 0, v.Length)
    End Sub
    Public Sub U16(v As Integer)
        B(CByte(v And &HFF), CByte((v >> 8) And &HFF))
    End Sub
    Public Sub I32(v As Integer)
        B(BitConverter.GetBytes(v))
    End Sub
    Public Sub I64(v As Long)
        B(BitConverter.GetBytes(v))
    End Sub
    ''' <summary>B_VARCHAR: one-byte length in characters, then UCS-2.</summary>
    Public Sub BStr(v As String)
        B(CByte(v.Length)) : B(Encoding.Unicode.GetBytes(v))
    End Sub
    ''' <summary>US_VARCHAR: two-byte length in characters, then UCS-2.</summary>
    Public Sub UStr(v As String)
        U16(v.Length) : B(Encoding.Unicode.GetBytes(v))
    End Sub
    ''' <summary>Builds a token whose body starts with a two-byte length.</summary>
    Public Sub Token(tok As Byte, body As Action(Of TdsIo))
        Dim t As New TdsIo(Nothing)
        body(t)
        Dim d = t.outp.ToArray()
        B(tok) : U16(d.Length) : B(d)
    End Sub

    Public Sub EnvChange(tipo As Byte, nuovo As String, vecchio As String)
        Token(&HE3, Sub(t)
                        t.B(tipo) : t.BStr(nuovo) : t.BStr(vecchio)
                    End Sub)
    End Sub
    Public Sub EnvChangeBin(tipo As Byte, nuovo() As Byte, vecchio() As Byte)
        Token(&HE3, Sub(t)
                        t.B(tipo) : t.B(CByte(nuovo.Length)) : t.B(nuovo) : t.B(CByte(vecchio.Length)) : t.B(vecchio)
                    End Sub)
    End Sub
    ''' <summary>ERROR (class 16) or INFO (class 0) token.</summary>
    Public Sub Messaggio(numero As Integer, testo As String, Optional classe As Byte = 16)
        Token(If(classe > 10, &HAA, &HAB), Sub(t)
                                                ' The state is always 1, the server name is always
                                                ' "TdsServer", the procedure name is empty and the
                                                ' source line is 1, unlike SQL Server, which reports
                                                ' its instance name, the procedure and line, and the
                                                ' error's own state.
                                                t.I32(numero) : t.B(1, classe) : t.UStr(testo) : t.BStr("TdsServer") : t.BStr("") : t.I32(1)
                                            End Sub)
    End Sub
    Public Sub Done(stato As Integer, righe As Long, Optional tok As Byte = &HFD)
        ' CurCmd is always 0, unlike SQL Server, which reports the statement kind that produced
        ' the DONE.
        B(tok) : U16(stato) : U16(0) : I64(righe)
    End Sub

    Public Sub TypeInfo(c As Col)
        If Fisso(c) Then B(FissoCod(c)) : Return
        B(c.Tipo)
        Select Case c.Tipo
            Case &H26, &H68, &H6D, &H6F, &H24 : B(CByte(c.Len))
            ' The decimal length is always 17 bytes whatever the precision, whereas SQL Server
            ' sends 5, 9, 13 or 17 according to the precision.
            Case &H6A, &H6C : B(17, c.Prec, c.Scale)
            Case &H29, &H2A : B(c.Scale)
            Case &H28
            Case &HA5 : U16(c.Len)
            ' Every string column carries this one fixed collation, unlike SQL Server, which sends
            ' each column's own collation.
            Case Else : U16(c.Len) : B(9, 4, &HD0, 0, &H34) ' SQL_Latin1_General_CP1_CI_AS
        End Select
    End Sub

    Public Sub ColMetadata(cols As List(Of Col))
        B(&H81) : U16(cols.Count)
        For Each c In cols
            I32(0) : U16(If(c.Nullable, 1, 0) Or 8) : TypeInfo(c) : BStr(c.Name)
        Next
    End Sub

    ''' <summary>A NOT NULL int, bit, float or datetime goes as its fixed-length type, as SQL Server sends it.</summary>
    Private Shared Function Fisso(c As Col) As Boolean
        Return Not c.Nullable AndAlso {&H26, &H68, &H6D, &H6F}.Contains(c.Tipo)
    End Function
    Private Shared Function FissoCod(c As Col) As Byte
        Select Case c.Tipo
            Case &H26 : Return If(c.Len = 1, &H30, If(c.Len = 2, &H34, If(c.Len = 4, &H38, &H7F)))
            Case &H68 : Return &H32
            Case &H6D : Return If(c.Len = 4, &H3B, &H3E)
            Case Else : Return &H3D
        End Select
    End Function

    ''' <summary>One value in the column's TDS type (Nothing or DBNull = NULL).</summary>
    Public Sub Valore(c As Col, v As Object)
        Dim nullo = v Is Nothing OrElse TypeOf v Is DBNull
        If Fisso(c) AndAlso Not nullo Then
            Dim t = outp.Length
            Valore(New Col(c.Tipo, c.Len), v)
            Dim d = outp.ToArray() : outp.SetLength(t) : B(d.Skip(CInt(t) + 1).ToArray()) ' without the length byte
            Return
        End If
        Select Case c.Tipo
            Case &H26
                If nullo Then B(0) : Return
                B(CByte(c.Len))
                Select Case c.Len
                    Case 1 : B(CByte(v))
                    Case 2 : U16(CShort(v))
                    Case 4 : I32(CInt(v))
                    Case Else : I64(CLng(v))
                End Select
            Case &H68
                If nullo Then B(0) Else B(1, CByte(If(CBool(v), 1, 0)))
            Case &H6D
                If nullo Then B(0) : Return
                If c.Len = 4 Then B(4) : B(BitConverter.GetBytes(CSng(v))) Else B(8) : B(BitConverter.GetBytes(CDbl(v)))
            Case &H6A, &H6C
                If nullo Then B(0) : Return
                Dim m = BigInteger.Abs(New BigInteger(Math.Round(CDec(v), c.Scale) * CDec(Math.Pow(10, Math.Min(c.Scale, 28)))))
                Dim d(15) As Byte, mb = m.ToByteArray()
                Array.Copy(mb, d, Math.Min(16, mb.Length))
                B(17, CByte(If(CDec(v) < 0, 0, 1))) : B(d)
            Case &H6F
                If nullo Then B(0) : Return
                Dim dt = CDate(v), t = CLng(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3)), g = (dt.Date - #1/1/1900#).Days
                If t >= 25920000 Then t -= 25920000 : g += 1
                B(8) : I32(g) : I32(CInt(t))
            Case &H28
                If nullo Then B(0) : Return
                B(3) : B(BitConverter.GetBytes(CDate(v).Date.Ticks \ TimeSpan.TicksPerDay).Take(3).ToArray())
            Case &H29
                If nullo Then B(0) : Return
                B(5) : B(BitConverter.GetBytes(CType(v, TimeSpan).Ticks).Take(5).ToArray())
            Case &H2A
                If nullo Then B(0) : Return
                Dim dt = CDate(v)
                B(8) : B(BitConverter.GetBytes(dt.TimeOfDay.Ticks).Take(5).ToArray()) : B(BitConverter.GetBytes(dt.Date.Ticks \ TimeSpan.TicksPerDay).Take(3).ToArray())
            Case &H24
                If nullo Then B(0) Else B(16) : B(CType(v, Guid).ToByteArray())
            Case Else ' &HE7 nvarchar, &HA5 varbinary
                Dim d() As Byte = Nothing
                If Not nullo Then d = If(c.Tipo = &HA5, CType(v, Byte()), Encoding.Unicode.GetBytes(Testo(v)))
                If c.Len <> &HFFFF Then
                    If nullo Then U16(&HFFFF) Else U16(d.Length) : B(d)
                ElseIf nullo Then
                    I64(-1)
                Else
                    I64(d.Length)
                    If d.Length > 0 Then I32(d.Length) : B(d)
                    I32(0)
                End If
        End Select
    End Sub

    Private Shared Function Testo(v As Object) As String
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff")
        Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>Reads the fields of a request.</summary>
Public Class TdsReader
    Public ReadOnly d() As Byte
    Public p As Integer
    Public Sub New(d() As Byte)
        Me.d = d
    End Sub
    Public Function U8() As Byte
        p += 1 : Return d(p - 1)
    End Function
    Public Function U16() As Integer
        p += 2 : Return d(p - 2) Or (CInt(d(p - 1)) << 8)
    End Function
    Public Function I32() As Integer
        p += 4 : Return BitConverter.ToInt32(d, p - 4)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(d, p, r, 0, n) : p += n
        Return r
    End Function
    Public Function Str(chars As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(chars * 2))
    End Function
    ''' <summary>Skips ALL_HEADERS.</summary>
    Public Sub SaltaHeaders()
        Dim n = BitConverter.ToInt32(d, p)
        ' The ALL_HEADERS contents, such as the transaction descriptor, are skipped unread, unlike
        ' SQL Server, which uses them to tie the request to a transaction.
        If n >= 4 AndAlso n < d.Length Then p += n
    End Sub

    ''' <summary>TYPE_INFO of a parameter.</summary>
    Public Function TypeInfo() As Col
        Dim c As New Col(U8())
        Select Case c.Tipo
            Case &H30 : c.Len = 1 : c.Tipo = &H26
            Case &H34 : c.Len = 2 : c.Tipo = &H26
            Case &H38 : c.Len = 4 : c.Tipo = &H26
            Case &H7F : c.Len = 8 : c.Tipo = &H26
            Case &H32 : c.Len = 1 : c.Tipo = &H68
            Case &H3B : c.Len = 4 : c.Tipo = &H6D
            Case &H3E : c.Len = 8 : c.Tipo = &H6D
            Case &H3D : c.Len = 8 : c.Tipo = &H6F
            Case &H3A : c.Len = 4 : c.Tipo = &H6F
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : c.Len = U8()
            Case &H6A, &H6C : c.Len = U8() : c.Prec = U8() : c.Scale = U8()
            Case &H29, &H2A, &H2B : c.Scale = U8()
            Case &H28
            Case &HE7, &HEF, &HA7, &HAF : c.Len = U16() : p += 5
            Case &HA5, &HAD : c.Len = U16()
            Case &H23, &H63 : c.Len = I32() : p += 5
            Case &H22 : c.Len = I32()
            ' Other parameter types, such as sql_variant, xml or table-valued parameters, throw
            ' here, unlike SQL Server, which accepts them.
            Case Else : Throw New NotSupportedException("tipo TDS " & c.Tipo)
        End Select
        Return c
    End Function

    ''' <summary>Value of a parameter of that type, as a .NET value (DBNull for NULL).</summary>
    Public Function Valore(c As Col) As Object
        Select Case c.Tipo
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24, &H6A, &H6C, &H28, &H29, &H2A, &H2B
                Dim n = U8()
                If n = 0 Then Return DBNull.Value
                Dim s = p : p += n
                Select Case c.Tipo
                    Case &H26
                        Select Case n
                            Case 1 : Return d(s)
                            Case 2 : Return BitConverter.ToInt16(d, s)
                            Case 4 : Return BitConverter.ToInt32(d, s)
                            Case Else : Return BitConverter.ToInt64(d, s)
                        End Select
                    Case &H68 : Return d(s) <> 0
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(d, s)), BitConverter.ToDouble(d, s))
                    Case &H6E
                        Dim m = If(n = 4, CLng(BitConverter.ToInt32(d, s)), (CLng(BitConverter.ToInt32(d, s)) << 32) Or CLng(BitConverter.ToUInt32(d, s + 4)))
                        Return m / 10000D
                    Case &H6F
                        If n = 4 Then Return #1/1/1900#.AddDays(BitConverter.ToUInt16(d, s)).AddMinutes(BitConverter.ToUInt16(d, s + 2))
                        ' datetime counts 1/300 s; rounded to the millisecond as SQL Server stores it (.000/.003/.007)
                        Return #1/1/1900#.AddDays(BitConverter.ToInt32(d, s)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(d, s + 4) / 0.3))
                    Case &H24 : Return New Guid(Bytes0(s, 16))
                    Case &H6A, &H6C
                        Dim m As New BigInteger(Bytes0(s + 1, n - 1).Concat({CByte(0)}).ToArray())
                        Dim v = CDec(m) / CDec(BigInteger.Pow(10, c.Scale))
                        Return If(d(s) = 0, -v, v)
                    Case &H28 : Return New Date(Giorni(s) * TimeSpan.TicksPerDay)
                    Case &H29 : Return New TimeSpan(Ticks(s, n, c.Scale))
                    Case Else ' datetime2, datetimeoffset (offset ignored)
                        Dim tl = If(c.Scale <= 2, 3, If(c.Scale <= 4, 4, 5))
                        Return New Date(Giorni(s + tl) * TimeSpan.TicksPerDay + Ticks(s, tl, c.Scale))
                End Select
            Case &H23, &H63, &H22
                Dim n = I32()
                If n = -1 Then Return DBNull.Value
                Return Converti(c, Bytes(n))
            Case Else
                If c.Len = &HFFFF Then ' PLP
                    Dim tot = BitConverter.ToInt64(d, p) : p += 8
                    If tot = -1 Then Return DBNull.Value
                    Dim ms As New MemoryStream
                    Do
                        Dim n = I32()
                        If n = 0 Then Exit Do
                        ms.Write(d, p, n) : p += n
                    Loop
                    Return Converti(c, ms.ToArray())
                End If
                Dim l = U16()
                If l = &HFFFF Then Return DBNull.Value
                Return Converti(c, Bytes(l))
        End Select
    End Function

    Private Function Bytes0(s As Integer, n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(d, s, r, 0, n)
        Return r
    End Function
    Private Function Giorni(s As Integer) As Long
        Return d(s) Or (CLng(d(s + 1)) << 8) Or (CLng(d(s + 2)) << 16)
    End Function
    Private Function Ticks(s As Integer, n As Integer, scale As Integer) As Long
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1
            v = (v << 8) Or d(s + i)
        Next
        Return v * CLng(Math.Pow(10, 7 - scale))
    End Function
    Private Shared Function Converti(c As Col, b() As Byte) As Object
        Select Case c.Tipo
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(b)
            Case &HA7, &HAF, &H23 : Return Encoding.GetEncoding(1252).GetString(b)
            Case Else : Return b
        End Select
    End Function
End Class
