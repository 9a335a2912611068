' Stand-in for Word (Microsoft.Office.Interop.Word), text part: stories, ranges, the selection, find/replace, tables
' and the formatting the callers set, written from the calls of ns nsOffice and nsRifiutiP. Each story (the main
' text, a text box, the header, the footer) is one string: paragraphs end with vbCr; a table is a run of rows, each
' row its cells (text, then the end-of-cell mark vbCr + Chr(7)) and then the end-of-row mark Chr(7). A range is a
' start and an end in one story and follows the edits made before or inside it. Formatting (font colour, borders,
' row height) is kept per range and written for whole table rows.
Imports System.Globalization

Namespace Word

    Friend Class TRow
        Friend P0, P1 As Integer
        ''' <summary>Start of each cell and its end after the end-of-cell mark.</summary>
        Friend ReadOnly Cells As New List(Of Integer())
    End Class

    Friend Class Story
        Friend Const CellEnd As String = vbCr & ChrW(7)
        Friend Const RowEnd As String = ChrW(7)
        Friend ReadOnly Doc As _Document
        Friend ReadOnly Type As WdStoryType
        Friend Text As String = ""
        Private ReadOnly _live As New List(Of WeakReference(Of Range))
        Private ReadOnly _formats As New List(Of Tuple(Of Range, String, String))

        Friend Sub New(doc As _Document, type As WdStoryType)
            Me.Doc = doc
            Me.Type = type
        End Sub

        Friend Function WholeRange() As Range
            Return New Range(Me, 0, Text.Length)
        End Function

        Friend Sub Track(r As Range)
            _live.Add(New WeakReference(Of Range)(r))
        End Sub

        ''' <summary>Replaces p0..p1 with newText; the other ranges of the story move with the text.</summary>
        Friend Sub Edit(p0 As Integer, p1 As Integer, newText As String, Optional edited As Range = Nothing)
            CheckEditable()
            Text = Text.Substring(0, p0) & newText & Text.Substring(p1)
            Dim delta = newText.Length - (p1 - p0)
            For i = _live.Count - 1 To 0 Step -1
                Dim r As Range = Nothing
                If Not _live(i).TryGetTarget(r) Then
                    _live.RemoveAt(i)
                ElseIf r IsNot edited AndAlso r.Story Is Me Then
                    r.P0 = If(r.P0 >= p1, r.P0 + delta, If(r.P0 > p0, p0, r.P0))
                    r.P1 = If(r.P1 >= p1, r.P1 + delta, If(r.P1 > p0, p0 + newText.Length, r.P1))
                End If
            Next
            _formats.RemoveAll(Function(f) f.Item1.P1 <= f.Item1.P0)
            Doc.Saved = False
        End Sub

        Private Sub CheckEditable()
            ' Word reports an edit to a protected document with a COMException, but this stub
            ' throws InvalidOperationException, so a caller that catches only COMException will
            ' not catch this one.
            If Doc.Protection IsNot Nothing Then Throw New InvalidOperationException("Il documento è protetto (" & Doc.Protection & ")")
        End Sub

        ''' <summary>Line ends become paragraph marks, or line breaks (Chr(11)) inside a table cell.</summary>
        Friend Shared Function Normalize(s As String, inCell As Boolean) As String
            s = s.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
            Return If(inCell, s.Replace(vbCr, ChrW(11)), s)
        End Function

        Friend Function InCell(p As Integer) As Boolean
            Return ParseTables.Any(Function(t) t.Any(Function(row) row.Cells.Any(Function(c) c(0) <= p AndAlso p <= c(1) - 2)))
        End Function

        Friend Function ParseTables() As List(Of List(Of TRow))
            Dim res As New List(Of List(Of TRow))
            Dim cur As List(Of TRow) = Nothing, row As TRow = Nothing
            Dim seg = 0, cellStart = 0
            For i = 0 To Text.Length - 1
                Dim c = Text(i)
                If c = ChrW(13) AndAlso Not (i + 1 < Text.Length AndAlso Text(i + 1) = ChrW(7)) Then
                    seg = i + 1 : cellStart = seg : cur = Nothing : row = Nothing
                ElseIf c = ChrW(7) AndAlso i > 0 AndAlso Text(i - 1) = ChrW(13) Then
                    If row Is Nothing Then row = New TRow With {.P0 = seg}
                    row.Cells.Add({cellStart, i + 1})
                    cellStart = i + 1
                ElseIf c = ChrW(7) AndAlso row IsNot Nothing Then
                    row.P1 = i + 1
                    If cur Is Nothing Then
                        cur = New List(Of TRow)
                        res.Add(cur)
                    End If
                    cur.Add(row)
                    row = Nothing : seg = i + 1 : cellStart = seg
                End If
            Next
            Return res
        End Function

        Friend Sub SetFormat(p0 As Integer, p1 As Integer, key As String, value As String)
            CheckEditable()
            _formats.RemoveAll(Function(f) f.Item2 = key AndAlso f.Item1.P0 = p0 AndAlso f.Item1.P1 = p1)
            _formats.Add(Tuple.Create(New Range(Me, p0, p1), key, value))
            Doc.Saved = False
        End Sub

        ''' <summary>The formatting set on ranges that cover p0..p1, the latest per key.</summary>
        Friend Function FormatsOf(p0 As Integer, p1 As Integer) As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)
            For Each f In _formats
                If f.Item1.P0 <= p0 AndAlso f.Item1.P1 >= p1 Then d(f.Item2) = f.Item3
            Next
            Return d
        End Function
    End Class

    Public Class Range
        Friend Story As Story
        Friend P0, P1 As Integer
        Private _find As Find

        Friend Sub New(story As Story, p0 As Integer, p1 As Integer)
            Me.Story = story
            Me.P0 = p0
            Me.P1 = p1
            If story IsNot Nothing Then story.Track(Me)
        End Sub

        ''' <summary>Setting it on a whole cell keeps the cell's end mark.</summary>
        Public Property Text As String
            Get
                Return Story.Text.Substring(P0, P1 - P0)
            End Get
            Set(value As String)
                Dim e = If(Text.EndsWith(Story.CellEnd), P1 - 2, P1)
                Dim v = Story.Normalize(If(value, ""), Story.InCell(P0))
                Dim kept = P1 - e
                Story.Edit(P0, e, v, Me)
                P1 = P0 + v.Length + kept
            End Set
        End Property

        Public Property [End] As Integer
            Get
                Return P1
            End Get
            Set(value As Integer)
                P1 = Math.Max(P0, Math.Min(value, Story.Text.Length))
            End Set
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return Story.Doc.App
            End Get
        End Property

        Public ReadOnly Property StoryType As WdStoryType
            Get
                Return Story.Type
            End Get
        End Property

        ''' <summary>Kept per range object, so settings made on one call hold for the next.</summary>
        Public ReadOnly Property Find As Find
            Get
                If _find Is Nothing Then _find = New Word.Find(Me)
                Return _find
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Word.Font(Me)
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return New Word.Borders(Me)
            End Get
        End Property

        ''' <summary>Text boxes are anchored in the main text; other stories hold none.</summary>
        Public ReadOnly Property ShapeRange As Shapes
            Get
                ' In Word, ShapeRange holds only the shapes anchored inside the range, but this
                ' stub returns every text box of the document for any range in the main text,
                ' whatever its bounds.
                Return New Word.Shapes(If(Story.Type = WdStoryType.wdMainTextStory, Story.Doc.ShapeList, New List(Of Shape)))
            End Get
        End Property

        ''' <summary>The next text box after a text box; Nothing for the other stories.</summary>
        Public Function NextStoryRange() As Range
            If Story.Type <> WdStoryType.wdTextFrameStory Then Return Nothing
            Dim i = Story.Doc.ShapeList.FindIndex(Function(s) s.Frame Is Story)
            Return If(i + 1 < Story.Doc.ShapeList.Count, Story.Doc.ShapeList(i + 1).Frame.WholeRange, Nothing)
        End Function

        ''' <summary>The tables that this range touches.</summary>
        Public ReadOnly Property Tables As Tables
            Get
                Dim lst = Story.ParseTables
                Return New Word.Tables(Story, Enumerable.Range(0, lst.Count).Where(Function(i) lst(i).Any(Function(r) r.P0 <= P1 AndAlso r.P1 > P0)))
            End Get
        End Property

        Public Sub [Select]()
            Application.Selection.SetTo(Story, P0, P1)
        End Sub

        ''' <summary>The stand-in's text goes on the clipboard (under the RTF format, where nsOffice looks for it).</summary>
        Public Sub Copy()
            Windows.Forms.Clipboard.SetData(Windows.Forms.DataFormats.Rtf, Text)
        End Sub

        Public Sub Paste()
            Dim data = Windows.Forms.Clipboard.GetData(Windows.Forms.DataFormats.Rtf)
            Text = If(data Is Nothing, Windows.Forms.Clipboard.GetText(), CStr(data))
        End Sub

        ''' <summary>A page break (Chr(12)) goes in before the range.</summary>
        Public Sub InsertBreak(Optional Type As Object = Nothing)
            ' The Type argument is ignored, so every call adds a page break, where Word inserts
            ' the kind of break asked for. Word also replaces a non-collapsed range with the
            ' break, while this stub inserts the break before the range and keeps the range's
            ' text.
            Story.Edit(P0, P0, ChrW(12))
        End Sub

        ''' <summary>Deletes the range, or the character after it when it is empty.</summary>
        Public Function Delete() As Integer
            If P0 = P1 Then
                If P0 >= Story.Text.Length Then Return 0
                Story.Edit(P0, P0 + 1, "", Me)
            Else
                Story.Edit(P0, P1, "", Me)
                P1 = P0
            End If
            Return 1
        End Function
    End Class

    Public Class Selection
        Inherits Word.Range
        Private ReadOnly _tracked As New HashSet(Of Story)

        Friend Sub New()
            MyBase.New(Nothing, 0, 0)
        End Sub

        Friend Sub SetTo(st As Story, p0 As Integer, p1 As Integer)
            Story = st
            Me.P0 = p0
            Me.P1 = p1
            If _tracked.Add(st) Then st.Track(Me)
        End Sub

        Public ReadOnly Property Range As Word.Range
            Get
                Return New Word.Range(Story, P0, P1)
            End Get
        End Property

        ''' <summary>A line of the stand-in is a paragraph (a table cell counts as one).</summary>
        Public Function MoveDown(Optional Unit As Object = Nothing, Optional Count As Object = 1, Optional Extend As Object = Nothing) As Integer
            ' Unit is ignored here, while Word moves by the unit it is given (lines by default, or
            ' paragraphs, windows or screens).
            Dim p = P1, moved = 0
            While moved < CInt(Count)
                Dim k = Story.Text.IndexOf(ChrW(13), p)
                If k < 0 Then Exit While
                p = k + 1
                While p < Story.Text.Length AndAlso Story.Text(p) = ChrW(7)
                    p += 1
                End While
                moved += 1
            End While
            Move(p, Extend)
            Return moved
        End Function

        Public Function MoveUp(Optional Unit As Object = Nothing, Optional Count As Object = 1, Optional Extend As Object = Nothing) As Integer
            Dim p = P0, moved = 0
            While moved < CInt(Count)
                Dim cur = If(p > 0, Story.Text.LastIndexOf(ChrW(13), p - 1) + 1, 0)
                If cur > 0 AndAlso cur = p AndAlso Story.Text(p - 1) = ChrW(13) Then cur = If(p > 1, Story.Text.LastIndexOf(ChrW(13), p - 2) + 1, 0)
                If cur = p Then Exit While
                p = cur
                moved += 1
            End While
            Move(p, Extend)
            Return moved
        End Function

        Private Sub Move(p As Integer, extend As Object)
            ' Word extends upward by moving the active end above the anchor, so the selection
            ' grows. Here the start never moves and the end is only clamped to it, so MoveUp with
            ' wdExtend collapses the selection to its start.
            If extend IsNot Nothing AndAlso CType(extend, WdMovementType) = WdMovementType.wdExtend Then
                P1 = Math.Max(P0, p)
            Else
                P0 = p
                P1 = p
            End If
        End Sub

        ''' <summary>Empty rows (as many cells as the last selected row) after the last selected row; they become the selection.</summary>
        Public Sub InsertRowsBelow(Optional NumRows As Object = 1)
            Dim rows = Story.ParseTables.SelectMany(Function(t) t).Where(Function(r) r.P0 <= P1 AndAlso r.P1 > P0).ToList
            If rows.Count = 0 Then Throw New InvalidOperationException("La selezione non è in una tabella")
            Dim last = rows(rows.Count - 1)
            Dim text = String.Concat(Enumerable.Repeat(String.Concat(Enumerable.Repeat(Story.CellEnd, last.Cells.Count)) & Story.RowEnd, CInt(NumRows)))
            Story.Edit(last.P1, last.P1, text)
            SetTo(Story, last.P1, last.P1 + text.Length)
        End Sub
    End Class

    Public Class Find
        Private ReadOnly _r As Range
        Private _m0 As Integer = -1, _m1 As Integer = -1

        Friend Sub New(r As Range)
            _r = r
        End Sub

        Public Property Text As String = ""
        Public ReadOnly Property Replacement As New Replacement
        ''' <summary>
        ''' Execute ignores this and always searches forward, while Word searches backward when
        ''' Forward is False.
        ''' </summary>
        Public Property Forward As Boolean = True
        Public Property Wrap As WdFindWrap
        ''' <summary>Only MatchCase changes the search; the stand-in searches plain text, with no formatting or word forms.</summary>
        Public Property Format As Boolean
        Public Property MatchCase As Boolean
        Public Property MatchWholeWord As Boolean
        Public Property MatchWildcards As Boolean
        Public Property MatchSoundsLike As Boolean
        Public Property MatchAllWordForms As Boolean

        Public Sub ClearFormatting()
        End Sub

        ''' <summary>Without Replace: finds the next occurrence (after the last one found, or from the range's start; with
        ''' wdFindContinue it wraps to the story's start) and the range becomes it. With wdReplaceAll: replaces every
        ''' occurrence in the story (within the range for wdFindStop).</summary>
        Public Function Execute(Optional Replace As Object = Nothing) As Boolean
            If Text = "" Then Return False
            Dim st = _r.Story
            Dim cmp = If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            ' Any non-Nothing Replace value replaces every occurrence here. In Word, wdReplaceNone
            ' replaces nothing and wdReplaceOne replaces only the first occurrence.
            If Replace IsNot Nothing Then
                Dim p1 = st.Text.Length, n = 0
                Dim i = If(Wrap = WdFindWrap.wdFindStop AndAlso _r.P1 > _r.P0, _r.P0, 0)
                If Wrap = WdFindWrap.wdFindStop AndAlso _r.P1 > _r.P0 Then p1 = _r.P1
                i = st.Text.IndexOf(Text, i, cmp)
                While i >= 0 AndAlso i + Text.Length <= p1
                    Dim repl = Story.Normalize(If(Replacement.Text, ""), st.InCell(i))
                    st.Edit(i, i + Text.Length, repl)
                    p1 += repl.Length - Text.Length
                    n += 1
                    i = st.Text.IndexOf(Text, i + repl.Length, cmp)
                End While
                Return n > 0
            End If
            Dim after = _r.P0 = _m0 AndAlso _r.P1 = _m1
            Dim limit = If(Wrap = WdFindWrap.wdFindStop AndAlso Not after AndAlso _r.P1 > _r.P0, _r.P1, st.Text.Length)
            Dim k = st.Text.IndexOf(Text, Math.Min(If(after, _r.P1, _r.P0), st.Text.Length), cmp)
            If k >= 0 AndAlso k + Text.Length > limit Then k = -1
            If k < 0 AndAlso Wrap = WdFindWrap.wdFindContinue Then k = st.Text.IndexOf(Text, cmp)
            If k < 0 Then Return False
            _r.P0 = k
            _r.P1 = k + Text.Length
            _m0 = _r.P0 : _m1 = _r.P1
            Return True
        End Function
    End Class

    Public Class Replacement
        Public Property Text As String = ""
        Public Sub ClearFormatting()
        End Sub
    End Class

    Public Class Font
        Private ReadOnly _r As Range

        Friend Sub New(r As Range)
            _r = r
        End Sub

        ''' <summary>
        ''' Write-only in this stub, while Word's Font.Color can also be read.
        ''' </summary>
        Public WriteOnly Property Color As WdColor
            Set(value As WdColor)
                _r.Story.SetFormat(_r.P0, _r.P1, "color", value.ToString)
            End Set
        End Property
    End Class

    Public Class Borders
        Private ReadOnly _r As Range

        Friend Sub New(r As Range)
            _r = r
        End Sub

        Public Function Item(Index As WdBorderType) As Border
            Return New Border(_r, Index)
        End Function
    End Class

    Public Class Border
        Private ReadOnly _r As Range
        Private ReadOnly _type As WdBorderType

        Friend Sub New(r As Range, type As WdBorderType)
            _r = r
            _type = type
        End Sub

        Public WriteOnly Property LineStyle As WdLineStyle
            Set(value As WdLineStyle)
                _r.Story.SetFormat(_r.P0, _r.P1, _type.ToString, value.ToString)
            End Set
        End Property
    End Class

    Public Class Tables
        Private ReadOnly _story As Story
        Private ReadOnly _indexes As List(Of Integer)

        Friend Sub New(story As Story, indexes As IEnumerable(Of Integer))
            _story = story
            _indexes = indexes.ToList
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _indexes.Count
            End Get
        End Property
        Public Function Item(Index As Integer) As Table
            Return New Table(_story, _indexes(Index - 1))
        End Function
    End Class

    ''' <summary>The n-th table of its story; a table of the stand-in holds no nested tables.</summary>
    Public Class Table
        Friend ReadOnly Story As Story
        Friend ReadOnly Index As Integer

        Friend Sub New(story As Story, index As Integer)
            Me.Story = story
            Me.Index = index
        End Sub

        Friend Function RowList() As List(Of TRow)
            Return Story.ParseTables()(Index)
        End Function

        Public ReadOnly Property Rows As Rows
            Get
                Return New Word.Rows(Me)
            End Get
        End Property
        Public ReadOnly Property Range As Word.Range
            Get
                Dim rl = RowList()
                Return New Word.Range(Story, rl(0).P0, rl(rl.Count - 1).P1)
            End Get
        End Property
        Public ReadOnly Property Application As Application
            Get
                Return Story.Doc.App
            End Get
        End Property
        Public ReadOnly Property Columns As Columns
            Get
                Return New Word.Columns(RowList.Max(Function(r) r.Cells.Count))
            End Get
        End Property
        Public ReadOnly Property Tables As Tables
            Get
                Return New Word.Tables(Story, New Integer() {})
            End Get
        End Property

        Public Sub [Select]()
            Range.Select()
        End Sub

        Public Function Cell(Row As Integer, Column As Integer) As Cell
            Return New Word.Cell(Me, Row - 1, Column - 1)
        End Function
    End Class

    Public Class Columns
        Friend Sub New(count As Integer)
            Me.Count = count
        End Sub
        Public ReadOnly Property Count As Integer
    End Class

    Public Class Rows
        Private ReadOnly _t As Table

        Friend Sub New(t As Table)
            _t = t
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _t.RowList.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Integer) As Row
            Get
                Return New Row(_t, Index - 1)
            End Get
        End Property

        ''' <summary>An empty row with as many cells as the row it goes before (or the last row), at the end by default.</summary>
        Public Function Add(Optional BeforeRow As Object = Nothing) As Row
            Dim rl = _t.RowList
            Dim i = If(BeforeRow Is Nothing, rl.Count, DirectCast(BeforeRow, Row).Index)
            Dim model = rl(Math.Min(i, rl.Count - 1))
            Dim pos = If(i < rl.Count, model.P0, model.P1)
            _t.Story.Edit(pos, pos, String.Concat(Enumerable.Repeat(Story.CellEnd, model.Cells.Count)) & Story.RowEnd)
            Return New Row(_t, i)
        End Function
    End Class

    Public Class Row
        Friend ReadOnly Table As Table
        Friend ReadOnly Index As Integer

        Friend Sub New(t As Table, index As Integer)
            Table = t
            Me.Index = index
        End Sub

        Private Function Span() As TRow
            Return Table.RowList()(Index)
        End Function

        Public ReadOnly Property Range As Word.Range
            Get
                Return New Word.Range(Table.Story, Span.P0, Span.P1)
            End Get
        End Property
        Public ReadOnly Property Cells As Cells
            Get
                Return New Word.Cells(Me)
            End Get
        End Property
        Public ReadOnly Property Application As Application
            Get
                Return Table.Story.Doc.App
            End Get
        End Property
        Public Property Height As Single
            Get
                Dim h As String = Nothing
                Table.Story.FormatsOf(Span.P0, Span.P1).TryGetValue("height", h)
                Return If(h Is Nothing, 0, Single.Parse(h, CultureInfo.InvariantCulture))
            End Get
            Set(value As Single)
                Table.Story.SetFormat(Span.P0, Span.P1, "height", value.ToString(CultureInfo.InvariantCulture))
            End Set
        End Property

        Public Sub [Select]()
            Range.Select()
        End Sub

        Public Sub Delete()
            Table.Story.Edit(Span.P0, Span.P1, "")
        End Sub
    End Class

    Public Class Cells
        Private ReadOnly _row As Row

        Friend Sub New(row As Row)
            _row = row
        End Sub

        Public Function Item(Index As Integer) As Cell
            Return New Cell(_row.Table, _row.Index, Index - 1)
        End Function
    End Class

    Public Class Cell
        Private ReadOnly _t As Table
        Private ReadOnly _row, _col As Integer

        Friend Sub New(t As Table, row As Integer, col As Integer)
            _t = t
            _row = row
            _col = col
        End Sub

        ''' <summary>The cell's text with its end-of-cell mark.</summary>
        Public ReadOnly Property Range As Word.Range
            Get
                Dim c = _t.RowList()(_row).Cells(_col)
                Return New Word.Range(_t.Story, c(0), c(1))
            End Get
        End Property

        Public Sub [Select]()
            Range.Select()
        End Sub
    End Class

End Namespace
