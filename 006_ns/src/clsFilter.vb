Public Class clsFilter
    Implements iFilter

    ''' <summary>
    ''' Picks the comparison that ndToDT and ndToSQL render.
    ''' </summary>
    Public ndType As ndEnum.enFilterType
    ''' <summary>
    ''' Inserted into the output text as is, with no quoting or escaping.
    ''' </summary>
    Public ndColName As String
    ''' <summary>
    ''' The value to compare against. For the in and not-in types it must already be a complete
    ''' parenthesised list in text form.
    ''' </summary>
    Public ndPar As Object

    Public Sub New(ByVal type As ndEnum.enFilterType, ByVal nomeCol As String, ByVal par As Object)
        Me.ndType = type
        Me.ndColName = nomeCol
        Me.ndPar = par
    End Sub
    ''' <summary>
    ''' Leaves ndPar as Nothing, which suits only the is-null and is-not-null types. With any other
    ''' type, ndToDT throws because Nothing matches none of the handled value types.
    ''' </summary>
    Public Sub New(ByVal type As ndEnum.enFilterType, ByVal nomeCol As String)
        Me.ndType = type
        Me.ndColName = nomeCol
    End Sub

    ''' <summary>
    ''' Renders the condition in DataTable expression syntax, with values written out as literals.
    ''' The "none" type and any unlisted type throw instead of returning an empty string.
    ''' </summary>
    Public Function ndToDT() As String Implements iFilter.ndToDT

        Select Case ndType
            Case ndEnum.enFilterType._0_niente
                Throw New Exception("Non è possibile applicare il filtro di tipo 'Nessuno'")
            Case ndEnum.enFilterType._10_uguale
                ' The value passes through ndToDTtoString, which quotes or formats it by type. For
                ' example, column Name with value O'Hara becomes Name='O''Hara'.
                Return ndColName & "=" & ndToDTtoString(ndPar)
            Case ndEnum.enFilterType._15_diverso
                Return ndColName & "<>" & ndToDTtoString(ndPar)
            Case ndEnum.enFilterType._20_contiene
                ' Wildcards are added around the escaped text. For example, value ab renders as
                ' Name like '%ab%'.
                Return ndColName & " like '%" & ndToDTtoStringLike(ndPar) & "%'"
            Case ndEnum.enFilterType._25_nonContiene
                Return ndColName & " not like '%" & ndToDTtoStringLike(ndPar) & "%'"
            Case ndEnum.enFilterType._30_iniziaCon
                Return ndColName & " like '" & ndToDTtoStringLike(ndPar) & "%'"
            Case ndEnum.enFilterType._40_in
                ' ndPar is concatenated as it stands, so it must already look like ('a','b').
                Return ndColName & " in " & ndPar
            Case ndEnum.enFilterType._41_nonIn
                Return ndColName & " not in " & ndPar
            Case ndEnum.enFilterType._50_isNull
                ' Ignores ndPar completely.
                Return ndColName & " is null "
            Case ndEnum.enFilterType._51_isNotNull
                Return ndColName & " is not null "
            Case ndEnum.enFilterType._60_maggiore
                Return ndColName & ">" & ndToDTtoString(ndPar)
            Case ndEnum.enFilterType._70_maggioreUguale
                Return ndColName & ">=" & ndToDTtoString(ndPar)
            Case ndEnum.enFilterType._80_minore
                Return ndColName & "<" & ndToDTtoString(ndPar)
            Case ndEnum.enFilterType._90_minoreUguale
                Return ndColName & "<=" & ndToDTtoString(ndPar)
            Case Else
                Throw New Exception("Tipo filtro non gestito")
        End Select

    End Function

    ''' <summary>
    ''' Produces SQL text plus SqlParameter objects. nPar is the next free parameter number; only
    ''' the branches that add a parameter increase it, so sibling filters never reuse a name.
    ''' </summary>
    Public Function ndToSQL(ByRef nPar As Integer) As iFilter.clsSqlFilter Implements iFilter.ndToSQL

        Select Case ndType
            Case ndEnum.enFilterType._0_niente
                Throw New Exception("Non è possibile applicare il filtro di tipo 'Nessuno'")
            Case ndEnum.enFilterType._10_uguale
                Dim sql As New iFilter.clsSqlFilter
                ' For example, nPar = 3 gives Col=@p3 with parameter @p3 set to ndPar, and nPar
                ' becomes 4 for the next filter.
                sql.ndStrSql = ndColName & "=" & "@p" & nPar.ToString
                sql.ndParameters.Add(New Data.SqlClient.SqlParameter("@p" & nPar.ToString, ndPar))
                nPar += 1
                Return sql
            Case ndEnum.enFilterType._15_diverso
                Dim sql As New iFilter.clsSqlFilter
                sql.ndStrSql = ndColName & "<>" & "@p" & nPar.ToString
                sql.ndParameters.Add(New Data.SqlClient.SqlParameter("@p" & nPar.ToString, ndPar))
                nPar += 1
                Return sql
            Case ndEnum.enFilterType._20_contiene
                Dim sql As New iFilter.clsSqlFilter
                sql.ndStrSql = ndColName & " like " & "@p" & nPar.ToString
                ' The wildcards belong to the parameter value, not to the SQL text. For example,
                ' ab is sent as %ab%.
                sql.ndParameters.Add(New Data.SqlClient.SqlParameter("@p" & nPar.ToString, "%" & ndPar & "%"))
                nPar += 1
                Return sql
            Case ndEnum.enFilterType._25_nonContiene
                Dim sql As New iFilter.clsSqlFilter
                sql.ndStrSql = ndColName & " not like " & "@p" & nPar.ToString
                sql.ndParameters.Add(New Data.SqlClient.SqlParameter("@p" & nPar.ToString, "%" & ndPar & "%"))
                nPar += 1
                Return sql
            Case ndEnum.enFilterType._30_iniziaCon
                Dim sql As New iFilter.clsSqlFilter
                sql.ndStrSql = ndColName & " like " & "@p" & nPar.ToString
                ' Only a trailing wildcard is added, so this matches values that begin with ndPar.
                sql.ndParameters.Add(New Data.SqlClient.SqlParameter("@p" & nPar.ToString, ndPar & "%"))
                nPar += 1
                Return sql
            Case ndEnum.enFilterType._40_in
                Dim sql As New iFilter.clsSqlFilter
                ' No parameter is created and nPar stays unchanged. The list text in ndPar becomes
                ' part of the SQL itself.
                sql.ndStrSql = ndColName & " in " & ndPar
                Return sql
            Case ndEnum.enFilterType._41_nonIn
                Dim sql As New iFilter.clsSqlFilter
                sql.ndStrSql = ndColName & " not in " & ndPar
                Return sql
            Case ndEnum.enFilterType._50_isNull
                Dim sql As New iFilter.clsSqlFilter
                ' Takes no value, so it adds no parameter and leaves the counter untouched.
                sql.ndStrSql = ndColName & " is null "
                Return sql
            Case ndEnum.enFilterType._51_isNotNull
                Dim sql As New iFilter.clsSqlFilter
                sql.ndStrSql = ndColName & " is not null "
                Return sql
            Case ndEnum.enFilterType._60_maggiore
                Dim sql As New iFilter.clsSqlFilter
                sql.ndStrSql = ndColName & ">" & "@p" & nPar.ToString
                sql.ndParameters.Add(New Data.SqlClient.SqlParameter("@p" & nPar.ToString, ndPar))
                nPar += 1
                Return sql
            Case ndEnum.enFilterType._70_maggioreUguale
                Dim sql As New iFilter.clsSqlFilter
                sql.ndStrSql = ndColName & ">=" & "@p" & nPar.ToString
                sql.ndParameters.Add(New Data.SqlClient.SqlParameter("@p" & nPar.ToString, ndPar))
                nPar += 1
                Return sql
            Case ndEnum.enFilterType._80_minore
                Dim sql As New iFilter.clsSqlFilter
                sql.ndStrSql = ndColName & "<" & "@p" & nPar.ToString
                sql.ndParameters.Add(New Data.SqlClient.SqlParameter("@p" & nPar.ToString, ndPar))
                nPar += 1
                Return sql
            Case ndEnum.enFilterType._90_minoreUguale
                Dim sql As New iFilter.clsSqlFilter
                sql.ndStrSql = ndColName & "<=" & "@p" & nPar.ToString
                sql.ndParameters.Add(New Data.SqlClient.SqlParameter("@p" & nPar.ToString, ndPar))
                nPar += 1
                Return sql
            Case Else
                Throw New Exception("Tipo filtro non gestito")
        End Select

    End Function

    ''' <summary>
    ''' Turns a value into a DataTable expression literal. Strings are single-quoted with embedded
    ''' quotes doubled. Integer types of every width are written as they are. Dates become
    ''' #MM/dd/yyyy#, which drops the time of day. Booleans become True or False. Any other type,
    ''' including Nothing, Decimal and Double, throws.
    ''' </summary>
    Private Function ndToDTtoString(ByVal par As Object) As String

        Dim s As String = ""

        Select Case True
            Case TypeOf par Is String
                s = "'" & par.ToString.Replace("'", "''") & "'"
            Case TypeOf par Is Byte _
                Or TypeOf par Is Int16 Or TypeOf par Is Int32 Or TypeOf par Is Int64 _
                Or TypeOf par Is SByte _
                Or TypeOf par Is UInt16 Or TypeOf par Is UInt32 Or TypeOf par Is UInt64
                s = par.ToString
            Case TypeOf par Is DateTime
                ' The format string is fixed, so the output does not change with the current
                ' culture.
                s = "#" & DirectCast(par, DateTime).ToString("MM/dd/yyyy") & "#"
            Case TypeOf par Is Boolean
                Dim b As Boolean = CType(par, Boolean)
                s = b.ToString
            Case Else
                Throw New Exception("Tipo Colonna non gestito")

        End Select

        Return s
    End Function

    ''' <summary>
    ''' Used for like patterns, where the caller supplies the surrounding quotes and percent signs.
    ''' Only strings are accepted.
    ''' </summary>
    Private Function ndToDTtoStringLike(ByVal par As Object) As String

        Dim s As String = ""

        Select Case True
            Case TypeOf par Is String
                s = par.ToString.Replace("'", "''")
            Case Else
                Throw New Exception("Tipo Colonna non gestito")
        End Select

        Return s
    End Function


    ''' <summary>
    ''' ritorna una List(of clsFilter) con solo i filtri presenti 
    ''' (il and e l'or non c'è)
    ''' </summary>
    Private Function ndLstFilter() As System.Collections.Generic.List(Of clsFilter) Implements iFilter.ndLstFilter

        ' A leaf returns a new list that holds just itself.
        Dim lst As New List(Of clsFilter)
        lst.Add(Me)
        Return lst

    End Function

    ''' <summary>
    ''' aggiunge alla lista i filtri presenti nella clsFilter
    ''' </summary>
    Private Function ndLstFilter(lst As System.Collections.Generic.List(Of clsFilter)) As System.Collections.Generic.List(Of clsFilter) Implements iFilter.ndLstFilter
        ' The recursion step: a leaf appends itself to the shared list that its parent passes in.
        ' Both overloads are Private, so callers reach them only through iFilter.
        lst.Add(Me)
        Return lst
    End Function

End Class

''' <summary>
''' Joins child filters with and. The list may hold leaves or other And/Or nodes, so filters can be
''' nested to any depth.
''' </summary>
Public Class clsFilterAnd
    Implements iFilter

    ''' <summary>
    ''' Children stay in insertion order, and that order sets both the output text and the parameter
    ''' numbering.
    ''' </summary>
    Private _lstFilter As New List(Of iFilter)

    Sub New(ByVal ParamArray filter As iFilter())
        _lstFilter.AddRange(filter)
    End Sub

    ''' <summary>
    ''' Appends more children after any already given, including Nothing entries, which every
    ''' renderer here skips.
    ''' </summary>
    Public Sub add(ByVal ParamArray filter As iFilter())
        _lstFilter.AddRange(filter)
    End Sub

    Public Function ndToDT() As String Implements iFilter.ndToDT

        ' Starts with just the opening parenthesis. The length test further down uses this to tell
        ' whether any child added text.
        Dim s As String = "("

        For Each f As iFilter In _lstFilter
            If Not IsNothing(f) Then
                Dim t As String = f.ndToDT
                ' A child that renders empty, such as an And or Or with no usable children, is
                ' left out, so no dangling and appears.
                If t <> "" Then
                    s &= t & " and "
                End If
            End If
        Next

        If s.Length > 1 Then
            ' Removes the trailing " and " (five characters) and closes the parenthesis. For
            ' example, (A=1 and B=2 and becomes (A=1 and B=2). If nothing was added, the length
            ' stays 1 and the result is empty.
            s = s.Substring(0, s.Length - 5) & ")"
        Else
            s = ""
        End If

        Return s

    End Function

    Public Function ndToSQL(ByRef nPar As Integer) As iFilter.clsSqlFilter Implements iFilter.ndToSQL

        Dim sqlRis As New iFilter.clsSqlFilter
        sqlRis.ndStrSql = "("

        For Each f As iFilter In _lstFilter
            If Not IsNothing(f) Then
                ' The same counter goes to each child in turn, so parameters are numbered in
                ' depth-first order across the whole tree.
                Dim t As iFilter.clsSqlFilter = f.ndToSQL(nPar)
                Dim s As String = t.ndStrSql
                If s <> "" Then
                    sqlRis.ndStrSql &= s & " and "
                    ' A child's parameters are kept only if its text is kept. A child that renders
                    ' empty contributes nothing.
                    sqlRis.ndParameters.AddRange(t.ndParameters)
                End If
            End If
        Next

        ' Same trimming rule as ndToDT: no kept children gives an empty string rather than ().
        If sqlRis.ndStrSql.Length > 1 Then
            sqlRis.ndStrSql = sqlRis.ndStrSql.Substring(0, sqlRis.ndStrSql.Length - 5) & ")"
        Else
            sqlRis.ndStrSql = ""
        End If

        Return sqlRis

    End Function


    ''' <summary>
    ''' ritorna una List(of clsFilter) con solo i filtri presenti 
    ''' (il and e l'or non c'è)
    ''' </summary>
    Public Function ndLstFilter() As System.Collections.Generic.List(Of clsFilter) Implements iFilter.ndLstFilter

        ' Starts a fresh list and lets each child add its leaves to it, so nested groups flatten
        ' in order.
        Dim lst As New List(Of clsFilter)
        For Each f As iFilter In _lstFilter
            If Not IsNothing(f) Then f.ndLstFilter(lst)
        Next
        Return lst

    End Function

    ''' <summary>
    ''' aggiunge alla lista i filtri presenti nella clsFilter
    ''' </summary>
    Private Function ndLstFilter(lst As System.Collections.Generic.List(Of clsFilter)) As System.Collections.Generic.List(Of clsFilter) Implements iFilter.ndLstFilter
        ' Appends to the caller's list instead of creating one, which lets a parent And or Or
        ' gather leaves from every level into a single list.
        For Each f As iFilter In _lstFilter
            If Not IsNothing(f) Then f.ndLstFilter(lst)
        Next
        Return lst
    End Function

End Class

''' <summary>
''' Works like clsFilterAnd, except that children are joined with or.
''' </summary>
Public Class clsFilterOr
    Implements iFilter

    Private _lstFilter As New List(Of iFilter)

    Sub New(ByVal ParamArray filter As iFilter())
        _lstFilter.AddRange(filter)
    End Sub

    ''' <summary>
    ''' Appends children just as clsFilterAnd.add does.
    ''' </summary>
    Public Sub ndAdd(ByVal ParamArray filter As iFilter())
        _lstFilter.AddRange(filter)
    End Sub

    Public Function ndToDT() As String Implements iFilter.ndToDT

        Dim s As String = "("

        For Each f As iFilter In _lstFilter
            If Not IsNothing(f) Then
                Dim t As String = f.ndToDT
                If t <> "" Then
                    s &= t & " or "
                End If
            End If
        Next

        If s.Length > 1 Then
            ' Removes the trailing " or " (four characters, one fewer than for and) before closing
            ' the parenthesis.
            s = s.Substring(0, s.Length - 4) & ")"
        Else
            s = ""
        End If

        Return s

    End Function

    Public Function ndToSQL(ByRef nPar As Integer) As iFilter.clsSqlFilter Implements iFilter.ndToSQL

        Dim sqlRis As New iFilter.clsSqlFilter
        sqlRis.ndStrSql = "("

        For Each f As iFilter In _lstFilter
            If Not IsNothing(f) Then
                Dim t As iFilter.clsSqlFilter = f.ndToSQL(nPar)
                Dim s As String = t.ndStrSql
                If s <> "" Then
                    sqlRis.ndStrSql &= s & " or "
                    sqlRis.ndParameters.AddRange(t.ndParameters)
                End If
            End If
        Next

        If sqlRis.ndStrSql.Length > 1 Then
            ' Four characters are trimmed for the same reason as in ndToDT. With no kept children
            ' the fragment is empty.
            sqlRis.ndStrSql = sqlRis.ndStrSql.Substring(0, sqlRis.ndStrSql.Length - 4) & ")"
        Else
            sqlRis.ndStrSql = ""
        End If

        Return sqlRis

    End Function


    ''' <summary>
    ''' ritorna una List(of clsFilter) con solo i filtri presenti 
    ''' (il and e l'or non c'è)
    ''' </summary>
    Public Function ndLstFilter() As System.Collections.Generic.List(Of clsFilter) Implements iFilter.ndLstFilter

        Dim lst As New List(Of clsFilter)
        For Each f As iFilter In _lstFilter
            ' Flattens nested groups in the same order as clsFilterAnd.
            If Not IsNothing(f) Then f.ndLstFilter(lst)
        Next
        Return lst

    End Function

    ''' <summary>
    ''' aggiunge alla lista i filtri presenti nella clsFilter
    ''' </summary>
    Private Function ndLstFilter(lst As System.Collections.Generic.List(Of clsFilter)) As System.Collections.Generic.List(Of clsFilter) Implements iFilter.ndLstFilter
        For Each f As iFilter In _lstFilter
            If Not IsNothing(f) Then f.ndLstFilter(lst)
        Next
        Return lst
    End Function

End Class
