' Stand-in for Excel (Microsoft.Office.Interop.Excel): the members that ns (nsOffice clsExcelApp/clsExcelWorkbook,
' db.vb clsDbXls) and nsRifiutiP (modMUD, the register) call, written from those calls. A workbook is a grid of cells
' per sheet, kept in a plain text file (the .xls file itself):
'   #sheet Foglio1          starts a sheet (a file without it holds one sheet, Foglio1)
'   a<TAB>b<TAB>c           one line per row from row 1, cells from column A separated by tabs; an empty line is an empty row
' In a cell \t \n \r \\ stand for tab, line feed, carriage return and backslash, and a leading \# for "#".
' Cells are read back as text; Save writes each value as VB's CStr gives it in the current culture.
' Showing the application (Visible = True) or PrintPreview writes the workbook, in the same form, to the output folder.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Excel

    Public Enum XlInsertShiftDirection
        xlShiftDown
        xlShiftToRight
    End Enum

    <ProgId("Excel.Application")>
    Public Class Application
        Private _visible As Boolean
        Private _quit As Boolean
        Friend ReadOnly Open As New List(Of Workbook)
        Friend Clipboard As Object(,)
        Friend _selection As Range
        Private _new As Integer

        Public ReadOnly Property Workbooks As New Workbooks(Me)

        ''' <summary>Reading it after Quit throws, as a vanished application would.</summary>
        Public Property Visible As Boolean
            Get
                If _quit Then Throw New InvalidOperationException("Excel è stato chiuso")
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If value Then
                    For Each wb In Open.ToArray
                        wb.WriteOutput()
                    Next
                End If
            End Set
        End Property

        Public ReadOnly Property Selection As Object
            Get
                Return _selection
            End Get
        End Property

        ''' <summary>Closes every workbook without saving it.</summary>
        Public Sub Quit()
            Open.Clear()
            _quit = True
        End Sub

        Friend Function NewName() As String
            _new += 1
            Return "Cartel" & _new
        End Function
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Private ReadOnly _app As Application

        Friend Sub New(app As Application)
            _app = app
        End Sub

        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = False) As Workbook
            Dim wb As New Workbook(_app, Path.GetFullPath(Filename), CBool([ReadOnly]))
            wb.Load()
            _app.Open.Add(wb)
            Return wb
        End Function

        ''' <summary>A new workbook with one empty sheet and no file until it is saved.</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim wb As New Workbook(_app, Nothing, False)
            wb.Name = _app.NewName()
            wb.Sheets.List.Add(New Worksheet(wb, "Foglio1"))
            _app.Open.Add(wb)
            Return wb
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly App As Application
        Friend ReadOnly FilePath As String
        Friend Name As String
        Private ReadOnly _readOnly As Boolean
        Private _output As String

        Friend Sub New(app As Application, filePath As String, [readOnly] As Boolean)
            Me.App = app
            Me.FilePath = filePath
            If filePath IsNot Nothing Then Name = Path.GetFileName(filePath)
            _readOnly = [readOnly]
        End Sub

        Public ReadOnly Property Sheets As New Sheets()
        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return Sheets.List(0)
            End Get
        End Property
        Public Property Saved As Boolean = True
        Public ReadOnly Property FullName As String
            Get
                Return If(FilePath, Name)
            End Get
        End Property

        Public Sub Save()
            If FilePath Is Nothing Then Throw New InvalidOperationException("La cartella " & Name & " non ha un file")
            If _readOnly Then Throw New IOException(FilePath & " è aperto in sola lettura")
            File.WriteAllText(FilePath, ToText(), Output.Utf8)
            Saved = True
        End Sub

        ''' <summary>Closes without saving; unsaved changes are lost.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            If App IsNot Nothing Then App.Open.Remove(Me)
        End Sub

        Public Sub PrintPreview()
            WriteOutput()
        End Sub

        Friend Sub WriteOutput()
            Output.Write(_output, Name, ToText())
        End Sub

        ''' <summary>Reads a workbook file without an application (the Word mail merge reads its data source so).</summary>
        Friend Shared Function LoadFile(fileName As String) As Workbook
            Dim wb As New Workbook(Nothing, Path.GetFullPath(fileName), True)
            wb.Load()
            Return wb
        End Function

        Friend Sub Load()
            Dim sheet As Worksheet = Nothing
            Dim r As Integer
            For Each line In File.ReadAllLines(FilePath, Output.Utf8)
                If line.StartsWith("#sheet ") Then
                    sheet = New Worksheet(Me, line.Substring(7).Trim)
                    Sheets.List.Add(sheet)
                    r = 0
                    Continue For
                End If
                If sheet Is Nothing Then
                    sheet = New Worksheet(Me, "Foglio1")
                    Sheets.List.Add(sheet)
                End If
                r += 1
                Dim cells = line.Split(ControlChars.Tab)
                For c = 0 To cells.Length - 1
                    If cells(c) <> "" Then sheet.SetCell(r, c + 1, Unescape(cells(c)))
                Next
            Next
            If Sheets.List.Count = 0 Then Sheets.List.Add(New Worksheet(Me, "Foglio1"))
            Saved = True
        End Sub

        Friend Function ToText() As String
            Dim sb As New StringBuilder
            For Each sheet In Sheets.List
                sb.Append("#sheet ").Append(sheet.Name).Append(vbLf)
                Dim last = sheet.UsedBounds()
                For r = 1 To If(last Is Nothing, 0, last(2))
                    Dim cells As New List(Of String)
                    For c = 1 To last(3)
                        Dim v = sheet.GetCell(r, c)
                        cells.Add(If(v Is Nothing, "", Escape(CStr(v))))
                    Next
                    While cells.Count > 0 AndAlso cells(cells.Count - 1) = ""
                        cells.RemoveAt(cells.Count - 1)
                    End While
                    sb.Append(String.Join(vbTab, cells)).Append(vbLf)
                Next
            Next
            Return sb.ToString
        End Function

        Private Shared Function Escape(s As String) As String
            s = s.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbLf, "\n").Replace(vbCr, "\r")
            If s.StartsWith("#") Then s = "\" & s
            Return s
        End Function

        Private Shared Function Unescape(s As String) As String
            If s.IndexOf("\"c) < 0 Then Return s
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            While i < s.Length
                If s(i) = "\"c AndAlso i + 1 < s.Length Then
                    i += 1
                    Select Case s(i)
                        Case "t"c : sb.Append(vbTab)
                        Case "n"c : sb.Append(vbLf)
                        Case "r"c : sb.Append(vbCr)
                        Case Else : sb.Append(s(i))
                    End Select
                Else
                    sb.Append(s(i))
                End If
                i += 1
            End While
            Return sb.ToString
        End Function
    End Class

    Public Class Sheets
        Friend ReadOnly List As New List(Of Worksheet)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By number from 1, or by name regardless of case.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then
                    Dim ws = List.Find(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If ws Is Nothing Then Throw New ArgumentException("Foglio " & CStr(Index) & " non trovato")
                    Return ws
                End If
                Return List(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Friend Const MaxRow As Integer = 1048576, MaxCol As Integer = 16384
        Friend ReadOnly Book As Workbook
        Private ReadOnly _cells As New Dictionary(Of Long, Object)

        Friend Sub New(book As Workbook, name As String)
            Me.Book = book
            Me.Name = name
        End Sub

        Public Property Name As String

        Friend Function GetCell(r As Integer, c As Integer) As Object
            Dim v As Object = Nothing
            _cells.TryGetValue(CLng(r) * (MaxCol + 1) + c, v)
            Return v
        End Function

        ''' <summary>Nothing, DBNull and "" empty the cell; a leading apostrophe only marks text and is dropped.</summary>
        Friend Sub SetCell(r As Integer, c As Integer, v As Object)
            If TypeOf v Is String AndAlso CStr(v).StartsWith("'") Then v = CStr(v).Substring(1)
            Dim key As Long = CLng(r) * (MaxCol + 1) + c
            If v Is Nothing OrElse TypeOf v Is DBNull OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then
                _cells.Remove(key)
            Else
                _cells(key) = v
            End If
            Book.Saved = False
        End Sub

        ''' <summary>First row, first column, last row, last column holding a value; Nothing on an empty sheet.</summary>
        Friend Function UsedBounds() As Integer()
            If _cells.Count = 0 Then Return Nothing
            Dim b() As Integer = {MaxRow, MaxCol, 0, 0}
            For Each k In _cells.Keys
                Dim r = CInt(k \ (MaxCol + 1)), c = CInt(k Mod (MaxCol + 1))
                b(0) = Math.Min(b(0), r) : b(1) = Math.Min(b(1), c) : b(2) = Math.Max(b(2), r) : b(3) = Math.Max(b(3), c)
            Next
            Return b
        End Function

        ''' <summary>Moves every cell at or past row r (down) or column c (right) by n.</summary>
        Friend Sub ShiftCells(down As Boolean, from As Integer, n As Integer)
            Dim moved As New Dictionary(Of Long, Object)
            For Each kv In _cells
                Dim r = CInt(kv.Key \ (MaxCol + 1)), c = CInt(kv.Key Mod (MaxCol + 1))
                If down AndAlso r >= from Then r += n
                If Not down AndAlso c >= from Then c += n
                moved(CLng(r) * (MaxCol + 1) + c) = kv.Value
            Next
            _cells.Clear()
            For Each kv In moved
                _cells(kv.Key) = kv.Value
            Next
        End Sub

        Public ReadOnly Property Cells As Excel.Range
            Get
                Return New Excel.Range(Me, 1, 1, MaxRow, MaxCol, Excel.Range.Kind.Cells)
            End Get
        End Property
        Public ReadOnly Property Rows As Excel.Range
            Get
                Return New Excel.Range(Me, 1, 1, MaxRow, MaxCol, Excel.Range.Kind.Rows)
            End Get
        End Property
        Public ReadOnly Property Columns As Excel.Range
            Get
                Return New Excel.Range(Me, 1, 1, MaxRow, MaxCol, Excel.Range.Kind.Columns)
            End Get
        End Property
        Public ReadOnly Property UsedRange As Excel.Range
            Get
                Dim b = If(UsedBounds(), {1, 1, 1, 1})
                Return New Excel.Range(Me, b(0), b(1), b(2), b(3), Excel.Range.Kind.Cells)
            End Get
        End Property

        ''' <summary>An address such as "A1", "B5:C7", "2:4" (rows) or "A:B" (columns), or two corner cells.</summary>
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Excel.Range
            Dim a = Excel.Range.Parse(Me, CStr(If(TypeOf Cell1 Is Excel.Range, DirectCast(Cell1, Excel.Range).Address, Cell1)))
            If Cell2 Is Nothing Then Return a
            Dim b = Excel.Range.Parse(Me, CStr(If(TypeOf Cell2 Is Excel.Range, DirectCast(Cell2, Excel.Range).Address, Cell2)))
            Return New Excel.Range(Me, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2), Excel.Range.Kind.Cells)
        End Function
    End Class

    ''' <summary>A rectangle of cells R1..R2 x C1..C2 (from 1); Kind says whether Count and Item go by cell, row or column.</summary>
    Public Class Range
        Friend Enum Kind
            Cells
            Rows
            Columns
        End Enum
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Private ReadOnly _kind As Kind

        Friend Sub New(sheet As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, kind As Kind)
            Me.Sheet = sheet
            Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
            _kind = kind
        End Sub

        Friend Shared Function Parse(sheet As Worksheet, address As String) As Range
            Dim parts = address.Replace("$", "").Trim.ToUpperInvariant.Split(":"c)
            Dim p1 = Cell(parts(0)), p2 = Cell(parts(parts.Length - 1))
            Dim k = If(p1(0) = 0, Kind.Columns, If(p1(1) = 0, Kind.Rows, Kind.Cells))
            Return New Range(sheet, If(p1(0) = 0, 1, p1(0)), If(p1(1) = 0, 1, p1(1)),
                             If(p2(0) = 0, Worksheet.MaxRow, p2(0)), If(p2(1) = 0, Worksheet.MaxCol, p2(1)), k)
        End Function

        ''' <summary>"AB12" gives {12, 28}; a missing row or column part gives 0.</summary>
        Private Shared Function Cell(s As String) As Integer()
            Dim col As Integer = 0, i As Integer = 0
            While i < s.Length AndAlso Char.IsLetter(s(i))
                col = col * 26 + AscW(s(i)) - AscW("A"c) + 1
                i += 1
            End While
            Dim row As Integer = If(i < s.Length, Integer.Parse(s.Substring(i)), 0)
            If row = 0 AndAlso col = 0 Then Throw New ArgumentException("Indirizzo non valido: " & s)
            Return {row, col}
        End Function

        Friend ReadOnly Property Address As String
            Get
                Return Letters(C1) & R1 & ":" & Letters(C2) & R2
            End Get
        End Property

        Private Shared Function Letters(c As Integer) As String
            Dim s As String = ""
            While c > 0
                s = ChrW(AscW("A"c) + (c - 1) Mod 26) & s
                c = (c - 1) \ 26
            End While
            Return s
        End Function

        ''' <summary>One cell gives its value; several give a 2-D array indexed from 1.</summary>
        Public Property Value As Object
            Get
                If R1 = R2 AndAlso C1 = C2 Then Return Sheet.GetCell(R1, C1)
                Dim arr = Array.CreateInstance(GetType(Object), {R2 - R1 + 1, C2 - C1 + 1}, {1, 1})
                For r = R1 To R2
                    For c = C1 To C2
                        arr.SetValue(Sheet.GetCell(r, c), r - R1 + 1, c - C1 + 1)
                    Next
                Next
                Return arr
            End Get
            Set(v As Object)
                If TypeOf v Is Array Then
                    Dim arr = DirectCast(v, Array)
                    If arr.Rank = 2 Then
                        For i = 0 To Math.Min(arr.GetLength(0), R2 - R1 + 1) - 1
                            For j = 0 To Math.Min(arr.GetLength(1), C2 - C1 + 1) - 1
                                Sheet.SetCell(R1 + i, C1 + j, arr.GetValue(arr.GetLowerBound(0) + i, arr.GetLowerBound(1) + j))
                            Next
                        Next
                    Else
                        ' A one-dimensional array runs down a one-column range, otherwise along the first row.
                        For i = 0 To arr.Length - 1
                            If C1 = C2 Then
                                If R1 + i <= R2 Then Sheet.SetCell(R1 + i, C1, arr.GetValue(arr.GetLowerBound(0) + i))
                            ElseIf C1 + i <= C2 Then
                                Sheet.SetCell(R1, C1 + i, arr.GetValue(arr.GetLowerBound(0) + i))
                            End If
                        Next
                    End If
                Else
                    For r = R1 To R2
                        For c = C1 To C2
                            Sheet.SetCell(r, c, v)
                        Next
                    Next
                End If
            End Set
        End Property

        ''' <summary>Formulas are not computed: a formula is kept as the text of the cell.</summary>
        Public Property Formula As Object
            Get
                Return Value
            End Get
            Set(v As Object)
                Value = v
            End Set
        End Property
        Public Property FormulaLocal As Object
            Get
                Return Value
            End Get
            Set(v As Object)
                Value = v
            End Set
        End Property

        ''' <summary>An address, or the n-th row/column of a row/column range, or the cell (row, column) counted from this range's corner.</summary>
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If TypeOf RowIndex Is String Then Return Parse(Sheet, CStr(RowIndex))
                Dim i = CInt(RowIndex)
                If ColumnIndex Is Nothing Then
                    Select Case _kind
                        Case Kind.Rows : Return New Range(Sheet, R1 + i - 1, C1, R1 + i - 1, C2, Kind.Rows)
                        Case Kind.Columns : Return New Range(Sheet, R1, C1 + i - 1, R2, C1 + i - 1, Kind.Columns)
                        Case Else
                            Dim w = C2 - C1 + 1
                            Return New Range(Sheet, R1 + (i - 1) \ w, C1 + (i - 1) Mod w, R1 + (i - 1) \ w, C1 + (i - 1) Mod w, Kind.Cells)
                    End Select
                End If
                Dim r = R1 + i - 1, c = C1 + CInt(ColumnIndex) - 1
                Return New Range(Sheet, r, c, r, c, Kind.Cells)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Select Case _kind
                    Case Kind.Rows : Return R2 - R1 + 1
                    Case Kind.Columns : Return C2 - C1 + 1
                    Case Else : Return (R2 - R1 + 1) * (C2 - C1 + 1)
                End Select
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, Kind.Columns)
            End Get
        End Property
        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, Kind.Rows)
            End Get
        End Property

        ''' <summary>The text file has no column widths, so there is nothing to fit.</summary>
        Public Sub AutoFit()
        End Sub

        Public Sub [Select]()
            Sheet.Book.App._selection = Me
        End Sub

        ''' <summary>Keeps the values of the used part of this range for the next Insert.</summary>
        Public Sub Copy()
            Dim b = If(Sheet.UsedBounds(), {R1, C1, R1, C1})
            Dim rLast = Math.Min(R2, Math.Max(b(2), R1)), cLast = Math.Min(C2, Math.Max(b(3), C1))
            Dim block(rLast - R1, cLast - C1) As Object
            For r = R1 To rLast
                For c = C1 To cLast
                    block(r - R1, c - C1) = Sheet.GetCell(r, c)
                Next
            Next
            Sheet.Book.App.Clipboard = block
        End Sub

        ''' <summary>Moves the cells at this range down (or right) by its height (or width) and fills it with the copied
        ''' cells, repeated; with nothing copied the inserted cells stay empty.</summary>
        Public Sub Insert(Optional Shift As Object = Nothing)
            Dim down = If(Shift Is Nothing, _kind <> Kind.Columns, CType(Shift, XlInsertShiftDirection) = XlInsertShiftDirection.xlShiftDown)
            If down Then Sheet.ShiftCells(True, R1, R2 - R1 + 1) Else Sheet.ShiftCells(False, C1, C2 - C1 + 1)
            Dim block = Sheet.Book.App.Clipboard
            If block Is Nothing Then Return
            Dim h = block.GetLength(0), w = block.GetLength(1)
            Dim rEnd = If(_kind = Kind.Columns, R1 + h - 1, R2), cEnd = If(_kind = Kind.Rows, C1 + w - 1, C2)
            For r = R1 To rEnd
                For c = C1 To cEnd
                    Sheet.SetCell(r, c, block((r - R1) Mod h, (c - C1) Mod w))
                Next
            Next
        End Sub
    End Class

End Namespace
