' Stand-in for SQL Server: splits T-SQL into statements and rewrites each one for PostgreSQL (one schema per database).
Imports System.Text.RegularExpressions

Public Class SqlErr
    Inherits Exception
    Public Numero As Integer
    Public Sub New(numero As Integer, msg As String)
        MyBase.New(msg)
        Me.Numero = numero
    End Sub
End Class

''' <summary>A token: I name (dotted parts), S string, N number, P @parameter, O operator, R text already in PostgreSQL form.</summary>
Public Class Tok
    Public K As Char, T As String
    Public Parts As New List(Of String), Q As New List(Of Boolean)
    Public Sub New(k As Char, t As String)
        Me.K = k : Me.T = t
    End Sub
    Public Function Kw(ParamArray w() As String) As Boolean
        Return K = "I"c AndAlso Parts.Count = 1 AndAlso Not Q(0) AndAlso w.Contains(Parts(0).ToLowerInvariant())
    End Function
    Public Function Op(o As String) As Boolean
        Return K = "O"c AndAlso T = o
    End Function
End Class

''' <summary>One statement translated: PostgreSQL text, its parameters in $n order, what runs after it.</summary>
Public Class Traduzione
    Public Sql As String
    Public Tipo As String          ' first keyword of the T-SQL statement
    Public Par As New List(Of String)
    Public Dopo As New List(Of String)
End Class

Public Module Sql
    Private ReadOnly Ops() As String = {"<>", ">=", "<=", "!=", "::", "||"}

    Public Function Lex(s As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0, unisci = False
        While i < s.Length
            Dim c = s(i), c2 = If(i + 1 < s.Length, s(i + 1), ChrW(0))
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso c2 = "-"c Then
                While i < s.Length AndAlso s(i) <> vbLf : i += 1 : End While
            ElseIf c = "/"c AndAlso c2 = "*"c Then
                Dim j = s.IndexOf("*/", i + 2)
                i = If(j < 0, s.Length, j + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso c2 = "'"c) Then
                If c <> "'"c Then i += 1
                Dim j = i + 1
                Do
                    j = s.IndexOf("'"c, j)
                    If j < 0 Then Throw New SqlErr(105, "Unclosed quotation mark after the character string.")
                    If j + 1 < s.Length AndAlso s(j + 1) = "'"c Then j += 2 Else Exit Do
                Loop
                r.Add(New Tok("S"c, s.Substring(i, j - i + 1))) : i = j + 1
            ElseIf c = "["c OrElse c = """"c Then
                ' The identifier ends at the first closing bracket or quote, whereas SQL Server
                ' reads a doubled ]] or "" inside it as one literal character.
                Dim fine = If(c = "["c, "]"c, """"c), j = s.IndexOf(fine, i + 1)
                If j < 0 Then Throw New SqlErr(105, "Unclosed quotation mark.")
                Nome(r, s.Substring(i + 1, j - i - 1), True, unisci) : i = j + 1
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim j = i + 1
                While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse "_@#$".Contains(s(j))) : j += 1 : End While
                Dim w = s.Substring(i, j - i)
                If c = "@"c AndAlso Not w.StartsWith("@@") Then r.Add(New Tok("P"c, w)) Else Nome(r, w, False, unisci)
                i = j
            ElseIf c = "0"c AndAlso (c2 = "x"c OrElse c2 = "X"c) Then ' binary literal 0x…
                Dim m = Regex.Match(s.Substring(i + 2), "^[0-9a-fA-F]*")
                r.Add(New Tok("R"c, "'\x" & m.Value & "'::bytea")) : i += 2 + m.Length
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(c2)) Then
                Dim m = Regex.Match(s.Substring(i), "^(\d*\.?\d*([eE][-+]?\d+)?)")
                r.Add(New Tok("N"c, m.Value)) : i += m.Length
            ElseIf c = "."c AndAlso r.Count > 0 AndAlso r.Last().K = "I"c Then
                If unisci Then r.Last().Parts.Add("") : r.Last().Q.Add(False)
                unisci = True : i += 1
                If c2 = "*"c Then r.Last().Parts.Add("*") : r.Last().Q.Add(False) : unisci = False : i += 1
                Continue While
            Else
                Dim o = If(Ops.Contains(c & c2), c & c2, c.ToString())
                r.Add(New Tok("O"c, o)) : i += o.Length
            End If
            unisci = False
        End While
        Return r
    End Function

    Private Sub Nome(r As List(Of Tok), n As String, q As Boolean, unisci As Boolean)
        If Not unisci Then r.Add(New Tok("I"c, n))
        r.Last().Parts.Add(n) : r.Last().Q.Add(q)
    End Sub

    ''' <summary>Statements of a batch: T-SQL needs no ';' between them.</summary>
    Public Function Dividi(ts As List(Of Tok)) As List(Of List(Of Tok))
        Dim r As New List(Of List(Of Tok)), cur As New List(Of Tok), dep = 0
        If ts.Count > 1 AndAlso ts(0).Kw("create", "alter") AndAlso ts(1).Kw("procedure", "proc") Then r.Add(ts) : Return r
        For Each t In ts
            If t.Op("(") Then dep += 1
            If t.Op(")") Then dep -= 1
            If dep = 0 AndAlso t.Op(";") Then
                If cur.Count > 0 Then r.Add(cur)
                cur = New List(Of Tok) : Continue For
            End If
            If dep = 0 AndAlso cur.Count > 0 AndAlso Inizio(t, cur) Then r.Add(cur) : cur = New List(Of Tok)
            cur.Add(t)
        Next
        If cur.Count > 0 Then r.Add(cur)
        Return r
    End Function

    Private Function Inizio(t As Tok, cur As List(Of Tok)) As Boolean
        Dim prima = cur(0), prec = cur.Last()
        If prec.Kw("on") OrElse prec.Op("(") Then Return False
        If t.Kw("select") Then Return Not (prec.Kw("union", "all", "except", "intersect", "as") OrElse prima.Kw("insert", "create", "alter"))
        If t.Kw("set") Then Return Not prima.Kw("update")
        Return t.Kw("insert", "update", "delete", "create", "drop", "alter", "use", "exec", "execute", "truncate", "declare", "commit", "rollback", "begin", "if", "print")
    End Function

    ''' <summary>One name part as PostgreSQL sees it: lower case, quoted when bracketed or odd; #temp → tt_temp.</summary>
    Public Function Id(n As String, Optional q As Boolean = False) As String
        If n = "*" Then Return n
        n = n.ToLowerInvariant()
        ' Local (#t) and global (##t) temporary names both become tt_t, since TrimStart drops
        ' every leading #, whereas SQL Server keeps them apart.
        If n.StartsWith("#") Then n = "tt_" & n.TrimStart("#"c)
        If q OrElse Not Regex.IsMatch(n, "^[a-z_][a-z0-9_$]*$") Then Return """" & n.Replace("""", """""") & """"
        Return n
    End Function

    ''' <summary>db.dbo.t → db.t, dbo.t → t, sys.x / INFORMATION_SCHEMA.x → tsql.x (the compatibility schema).</summary>
    Public Function NomePg(t As Tok) As String
        Dim p = t.Parts, n = p.Count
        Dim ult = Id(p(n - 1), t.Q(n - 1))
        If n = 1 Then Return ult
        Dim sch = p(n - 2).ToLowerInvariant()
        If sch = "sys" OrElse sch = "information_schema" Then Return "tsql." & ult
        If n >= 3 AndAlso p(n - 3) <> "" Then Return Id(p(n - 3), t.Q(n - 3)) & "." & ult
        If sch = "dbo" OrElse sch = "" Then Return ult
        Return Id(p(n - 2), t.Q(n - 2)) & "." & ult
    End Function

    ''' <summary>T-SQL type (name tokens from i to fine-1) → PostgreSQL type, and the T-SQL description kept in a column comment.</summary>
    Public Function Tipo(ts As List(Of Tok), i As Integer, fine As Integer, ByRef desc As String) As String
        Dim nome = ts(i).Parts.Last().ToLowerInvariant(), a As New List(Of String)
        For k = i + 1 To fine - 1
            If ts(k).K = "N"c OrElse ts(k).Kw("max") Then a.Add(ts(k).T.ToLowerInvariant())
        Next
        Dim a0 = If(a.Count > 0, If(a(0) = "max", -1, CInt(a(0))), 0), a1 = If(a.Count > 1, CInt(a(1)), 0)
        Select Case nome
            Case "char", "varchar", "nchar", "nvarchar", "sysname"
                ' The returned type carries no length, so over-long strings are stored, whereas
                ' SQL Server rejects them with error 8152 under default settings; the declared
                ' length survives only in the column comment.
                desc = nome & "|" & If(nome = "sysname", 128, If(a.Count = 0, 1, a0)) & "||" : Return "tsql.citext"
            Case "binary", "varbinary" : desc = nome & "|" & If(a.Count = 0, 1, a0) & "||" : Return "bytea"
            Case "decimal", "numeric"
                If a.Count = 0 Then a0 = 18
                desc = nome & "||" & a0 & "|" & a1 : Return "numeric(" & a0 & "," & a1 & ")"
            Case "float" : desc = If(a.Count > 0 AndAlso a0 <= 24, "real", "float") & "|||" : Return If(a.Count > 0 AndAlso a0 <= 24, "real", "double precision")
        End Select
        desc = nome & "|||"
        Select Case nome
            Case "bit" : Return "boolean"
            ' tinyint becomes smallint, so values outside 0 to 255, which SQL Server rejects for
            ' tinyint, are accepted.
            Case "tinyint", "smallint" : Return "smallint"
            Case "int", "integer" : Return "integer"
            Case "bigint" : Return "bigint"
            Case "real" : Return "real"
            Case "money" : Return "numeric(19,4)"
            Case "smallmoney" : Return "numeric(10,4)"
            ' timestamp(3) keeps whole milliseconds, while SQL Server datetime rounds to steps of
            ' .000, .003 and .007 seconds.
            Case "datetime" : Return "timestamp(3)"
            Case "smalldatetime" : Return "timestamp(0)"
            Case "datetime2" : Return "timestamp"
            Case "date", "time" : Return nome
            Case "text", "ntext", "xml" : Return "tsql.citext"
            ' timestamp and rowversion become plain bytea, so no value is generated on insert or
            ' update, unlike SQL Server, which sets a new rowversion on every change to the row.
            Case "image", "timestamp", "rowversion" : Return "bytea"
            Case "uniqueidentifier" : Return "uuid"
            Case Else : Throw New SqlErr(2715, "Column, parameter, or variable: cannot find data type " & nome & ".")
        End Select
    End Function

    Private Function Chiusa(ts As List(Of Tok), i As Integer) As Integer
        Dim d = 0
        For j = i To ts.Count - 1
            If ts(j).Op("(") Then d += 1
            If ts(j).Op(")") Then d -= 1 : If d = 0 Then Return j
        Next
        Throw New SqlErr(102, "Incorrect syntax near '('.")
    End Function

    ''' <summary>Position of the first token at depth 0 (relative to i) for which f is true, or fine.</summary>
    Private Function Trova(ts As List(Of Tok), i As Integer, fine As Integer, f As Func(Of Tok, Boolean)) As Integer
        Dim d = 0
        For j = i To fine - 1
            If d = 0 AndAlso f(ts(j)) Then Return j
            If ts(j).Op("(") Then d += 1
            If ts(j).Op(")") Then d -= 1 : If d < 0 Then Return j
        Next
        Return fine
    End Function

    Private Function R(t As String) As Tok
        Return New Tok("R"c, t)
    End Function

    ''' <summary>Translates one statement; pars names the parameters that exist (lower case, with @); procPrefix set = inside a procedure body.</summary>
    Public Function Traduci(ts As List(Of Tok), pars As ICollection(Of String), Optional inProc As Boolean = False) As Traduzione
        Dim tr As New Traduzione With {.Tipo = If(ts(0).K = "I"c, ts(0).Parts(0).ToLowerInvariant(), "")}
        Dim n = ts.Count
        ' statement forms
        If ts(0).Kw("create", "drop") AndAlso n > 2 AndAlso ts(1).Kw("database") Then
            tr.Sql = If(ts(0).Kw("create"), "create schema ", "drop schema ") & Id(ts(2).Parts(0), True) & If(ts(0).Kw("drop"), " cascade", "")
            Return tr
        End If
        If ts(0).Kw("create", "alter") AndAlso n > 2 AndAlso ts(1).Kw("procedure", "proc") Then Return Procedura(ts, tr)
        If ts(0).Kw("exec", "execute") AndAlso n > 1 Then
            If ts(1).Parts.Last().ToLowerInvariant().StartsWith("sp_refresh") Then tr.Sql = "" : Return tr
            ts.Insert(2, New Tok("O"c, "(")) : ts.Add(New Tok("O"c, ")")) : ts(0) = R("select * from")
        End If
        If ts(0).Kw("delete") AndAlso n > 1 AndAlso Not ts(1).Kw("from") Then ts.Insert(1, R("from"))
        If ts(0).Kw("update") Then AggiornaJoin(ts)
        If ts(0).Kw("create") AndAlso n > 2 AndAlso ts(1).Kw("table") Then CreaTabella(ts, tr)
        If ts(0).Kw("alter") AndAlso n > 4 AndAlso ts(1).Kw("table") AndAlso ts(3).Kw("add") AndAlso Not ts(4).Kw("constraint", "primary", "unique", "foreign", "check") Then
            Colonna(ts, 4, ts.Count, NomePg(ts(2)), tr) : ts.Insert(4, R("column"))
        End If
        ' expressions
        Dim i = 0
        While i < ts.Count
            Dim t = ts(i), seguePar = i + 1 < ts.Count AndAlso ts(i + 1).Op("(")
            If t.Kw("top") AndAlso i > 0 AndAlso ts(i - 1).Kw("select", "distinct") Then
                Dim lim As List(Of Tok)
                If ts(i + 1).Op("(") Then lim = ts.GetRange(i + 2, Chiusa(ts, i + 1) - i - 2) Else lim = ts.GetRange(i + 1, 1)
                ts.RemoveRange(i, lim.Count + If(ts(i + 1).Op("("), 3, 1))
                Dim fine = Trova(ts, i, ts.Count, Function(x) x.Kw("union", "except", "intersect"))
                ts.Insert(fine, R("limit")) : ts.InsertRange(fine + 1, lim)
                Continue While
            ElseIf t.Kw("convert") AndAlso seguePar Then
                Dim m = Chiusa(ts, i + 1), v = Trova(ts, i + 2, m, Function(x) x.Op(","))
                Dim v2 = Trova(ts, v + 1, m, Function(x) x.Op(","))
                Dim pg = Tipo(ts, i + 2, v, Nothing)
                Dim expr = ts.GetRange(v + 1, v2 - v - 1)
                ts.RemoveRange(i, m - i + 1)
                ts.InsertRange(i, {R("cast"), New Tok("O"c, "(")}.Concat(expr).Concat({R("as " & pg), New Tok("O"c, ")")}))
            ElseIf t.Kw("cast") AndAlso seguePar Then
                Dim m = Chiusa(ts, i + 1), a = Trova(ts, i + 2, m, Function(x) x.Kw("as"))
                Dim pg = Tipo(ts, a + 1, m, Nothing)
                ts.RemoveRange(a + 1, m - a - 1) : ts.Insert(a + 1, R(pg))
            ElseIf t.Kw("isnull") AndAlso seguePar Then
                ' SQL Server ISNULL takes the type of its first argument and converts the second
                ' to it, while coalesce takes the common type of all its arguments.
                ts(i) = R("coalesce")
            ElseIf t.Kw("count") AndAlso seguePar Then
                ts.Insert(Chiusa(ts, i + 1) + 1, R("::int"))
            ElseIf t.Kw("like") AndAlso i + 1 < ts.Count AndAlso (i + 2 >= ts.Count OrElse Not ts(i + 2).Kw("escape")) AndAlso "SP".Contains(ts(i + 1).K) Then
                ts.Insert(i + 2, R("escape ''"))
            ElseIf t.K = "P"c Then
                Dim nome = t.T.ToLowerInvariant()
                If inProc Then
                    ts(i) = R("p_" & nome.Substring(1))
                Else
                    If Not pars.Contains(nome) Then Throw New SqlErr(137, "Must declare the scalar variable """ & t.T & """.")
                    If Not tr.Par.Contains(nome) Then tr.Par.Add(nome)
                    ts(i) = R("$" & (tr.Par.IndexOf(nome) + 1) & If(i + 1 < ts.Count AndAlso ts(i + 1).Kw("is"), "::text", ""))
                End If
            End If
            i += 1
        End While
        tr.Sql = Testo(ts)
        Return tr
    End Function

    Public Function Testo(ts As IEnumerable(Of Tok)) As String
        Return String.Join(" ", ts.Select(Function(t) If(t.K = "I"c, NomePg(t), t.T)))
    End Function

    ''' <summary>UPDATE t SET … FROM t A JOIN src ON cond [WHERE w] → UPDATE t AS A SET … FROM src WHERE cond [AND (w)]: PostgreSQL would join t twice.</summary>
    Private Sub AggiornaJoin(ts As List(Of Tok))
        Dim f = Trova(ts, 2, ts.Count, Function(x) x.Kw("from"))
        If f + 2 >= ts.Count OrElse ts(f + 1).K <> "I"c OrElse NomePg(ts(f + 1)) <> NomePg(ts(1)) Then Return
        Dim a = f + 2
        If ts(a).Kw("as") Then a += 1
        If ts(a).Kw("inner", "join") OrElse ts(a).K <> "I"c Then Return
        Dim j = a + 1
        If ts(j).Kw("inner") Then j += 1
        If Not ts(j).Kw("join") Then Return
        Dim o = Trova(ts, j + 1, ts.Count, Function(x) x.Kw("on"))
        Dim w = Trova(ts, o + 1, ts.Count, Function(x) x.Kw("where"))
        Dim nuovi As New List(Of Tok) From {ts(0), ts(1), R("as"), ts(a)}
        nuovi.AddRange(ts.GetRange(2, f - 1))                       ' SET … FROM
        nuovi.AddRange(ts.GetRange(j + 1, o - j - 1)) : nuovi.Add(R("where"))
        nuovi.AddRange(ts.GetRange(o + 1, w - o - 1))
        If w < ts.Count Then nuovi.Add(R("and (")) : nuovi.AddRange(ts.GetRange(w + 1, ts.Count - w - 1)) : nuovi.Add(R(")"))
        ts.Clear() : ts.AddRange(nuovi)
    End Sub

    ''' <summary>CREATE TABLE: T-SQL types → PostgreSQL, identity, #temp; the declared names and types go into comments.</summary>
    Private Sub CreaTabella(ts As List(Of Tok), tr As Traduzione)
        Dim nome = NomePg(ts(2)), temp = ts(2).Parts.Last().StartsWith("#")
        If temp Then ts(1) = R("temp table")
        ts.RemoveAll(Function(x) x.Kw("clustered", "nonclustered", "asc"))
        Dim p = 3
        If Not temp Then tr.Dopo.Add("comment on table " & nome & " is " & Lit(ts(2).Parts.Last()))
        If p >= ts.Count OrElse Not ts(p).Op("(") Then Return
        Dim fine = Chiusa(ts, p)
        Dim i = p + 1
        While i < fine
            Dim e = Trova(ts, i, fine, Function(x) x.Op(","))
            If Not ts(i).Kw("constraint", "primary", "unique", "foreign", "check", "index") Then
                Dim prima = ts.Count
                Colonna(ts, i, e, If(temp, Nothing, nome), tr)
                fine += ts.Count - prima : e += ts.Count - prima
            End If
            i = e + 1
        End While
    End Sub

    ''' <summary>Column definition from i to e-1: its type and IDENTITY translated; a comment keeps name and T-SQL type.</summary>
    Private Sub Colonna(ts As List(Of Tok), i As Integer, e As Integer, tabella As String, tr As Traduzione)
        Dim t = i + 1, tf = t + 1, desc = ""
        If tf < e AndAlso ts(tf).Op("(") Then tf = Chiusa(ts, tf) + 1
        Dim pg = Tipo(ts, t, tf, desc)
        ts.RemoveRange(t, tf - t) : ts.Insert(t, R(pg))
        e -= tf - t - 1
        For k = t To e - 1
            If ts(k).Kw("identity") Then
                Dim kf = If(k + 1 < e AndAlso ts(k + 1).Op("("), Chiusa(ts, k + 1), k)
                Dim seme = String.Concat(ts.Skip(k + 2).Take(kf - k - 2).Select(Function(x) x.T)).Split(","c)
                ts.RemoveRange(k, kf - k + 1)
                ' Identity "by default" lets explicit values into the column without notice,
                ' whereas SQL Server refuses them unless IDENTITY_INSERT is on for the table.
                ts.Insert(k, R("generated by default as identity" & If(seme.Length = 2, " (start with " & seme(0) & " increment by " & seme(1) & ")", "")))
                Exit For
            End If
        Next
        If tabella IsNot Nothing Then tr.Dopo.Add("comment on column " & tabella & "." & Id(ts(i).Parts(0), ts(i).Q(0)) & " is " & Lit(ts(i).Parts(0) & "|" & desc))
    End Sub

    Public Function Lit(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    ''' <summary>CREATE PROCEDURE p @a type, @b type OUTPUT AS body → a PL/pgSQL function with INOUT parameters (p_a, p_b).</summary>
    Private Function Procedura(ts As List(Of Tok), tr As Traduzione) As Traduzione
        Dim nome = NomePg(ts(2)), i = 3, args As New List(Of String), uscite = 0
        If ts(i).Op("(") Then i += 1
        While i < ts.Count AndAlso ts(i).K = "P"c
            Dim e = Trova(ts, i + 1, ts.Count, Function(x) x.Op(",") OrElse x.Kw("as") OrElse x.Op(")"))
            Dim te = Trova(ts, i + 2, e, Function(x) x.Op("=") OrElse x.Kw("output", "out"))
            Dim uscita = ts.Skip(i).Take(e - i).Any(Function(x) x.Kw("output", "out"))
            If uscita Then uscite += 1
            args.Add(If(uscita, "inout ", "") & "p_" & ts(i).T.Substring(1).ToLowerInvariant() & " " & Tipo(ts, i + 1, te, Nothing))
            i = If(ts(e).Op(","), e + 1, e)
        End While
        If ts(i).Op(")") Then i += 1
        If Not ts(i).Kw("as") Then Throw New SqlErr(102, "Incorrect syntax near '" & ts(i).T & "'.")
        Dim corpo = ts.GetRange(i + 1, ts.Count - i - 1)
        If corpo.Count > 1 AndAlso corpo(0).Kw("begin") AndAlso corpo.Last().Kw("end") Then corpo = corpo.GetRange(1, corpo.Count - 2)
        Dim sb As New StringBuilder
        For Each st In Dividi(corpo)
            If st(0).Kw("set") AndAlso st.Count > 2 AndAlso st(1).K = "P"c Then ' set @v = expr
                st(0) = R("") : st(2) = R(":=")
            ElseIf st(0).Kw("set") Then
                Continue For
            ElseIf st(0).Kw("select") AndAlso st.Count > 2 AndAlso st(1).K = "P"c AndAlso st(2).Op("=") Then ' select @v = expr, … from
                Dim vars As New List(Of String), k = 1
                While k < st.Count AndAlso st(k).K = "P"c AndAlso st(k + 1).Op("=")
                    vars.Add("p_" & st(k).T.Substring(1).ToLowerInvariant()) : st.RemoveRange(k, 2)
                    k = Trova(st, k, st.Count, Function(x) x.Op(",") OrElse x.Kw("from", "where"))
                    If k < st.Count AndAlso st(k).Op(",") Then k += 1
                End While
                st.Insert(Trova(st, 1, st.Count, Function(x) x.Kw("from", "where")), R("into " & String.Join(",", vars)))
            End If
            sb.Append(Traduci(st, Nothing, True).Sql).Append(";" & vbLf)
        Next
        ' A SELECT in the body that has no INTO fails at run time in PL/pgSQL, which has no
        ' destination for its rows, whereas a SQL Server procedure sends those rows to the client.
        tr.Sql = "create or replace function " & nome & "(" & String.Join(", ", args) & ")" & If(uscite = 0, " returns void", "") &
            " language plpgsql as $tsql$ begin" & vbLf & sb.ToString() & "end $tsql$"
        Return tr
    End Function
End Module
