' Stand-in for Word (Microsoft.Office.Interop.Word): the application, its documents and the mail merge, with the
' members that ns (nsOffice clsWordApp/clsWordDoc/clsWordTable) and nsRifiutiP (formulario, DDT, register) call,
' written from those calls. A document is a plain text file (the .doc file itself), one paragraph a line:
'   #protect <WdProtectionType>   the document is protected (written by Save)
'   #shape <alternative text>     a text box; its text is on the lines up to #end
'   #table                        a table; each line up to #end is a row, cells separated by "|"
'                                 (in a cell "\|" is a "|" and "\\" a "\"); "#row key=value ..." before a row keeps
'                                 its formatting (font colour, borders, height)
'   #header / #footer             the primary header or footer; its text is on the lines up to #end
'   ##text                        a paragraph that starts with "#"
' «name» in a mail-merge main document is a merge field. Printing, print preview, and showing a visible document
' write it, in the same form, to the output folder (Output.vb).
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Word

    ''' <summary>
    ''' Each enum here has Word's member names, but the members take the default values 0, 1, 2 and
    ''' so on, while Word's own constants differ (wdColorWhite is 16777215 in Word and 0 here). Only
    ''' the names match, so a number cast to one of these enums does not give the same member it
    ''' gives in Word.
    ''' </summary>
    Public Enum WdAlertLevel
        wdAlertsNone
    End Enum
    Public Enum WdSaveOptions
        wdDoNotSaveChanges
    End Enum
    Public Enum WdGoToItem
        wdGoToPercent
    End Enum
    Public Enum WdGoToDirection
        wdGoToAbsolute
    End Enum
    Public Enum WdBreakType
        wdPageBreak
    End Enum
    Public Enum WdProtectionType
        wdAllowOnlyComments
    End Enum
    Public Enum WdFindWrap
        wdFindStop
        wdFindContinue
    End Enum
    Public Enum WdReplace
        wdReplaceAll
    End Enum
    Public Enum WdSeekView
        wdSeekMainDocument
        wdSeekCurrentPageHeader
        wdSeekCurrentPageFooter
    End Enum
    Public Enum WdStoryType
        wdMainTextStory
        wdTextFrameStory
        wdPrimaryHeaderStory
        wdPrimaryFooterStory
        wdEvenPagesHeaderStory
        wdEvenPagesFooterStory
        wdFirstPageHeaderStory
        wdFirstPageFooterStory
    End Enum
    Public Enum WdHeaderFooterIndex
        wdHeaderFooterPrimary
    End Enum
    Public Enum WdViewType
        wdPrintView
    End Enum
    Public Enum WdUnits
        wdLine
    End Enum
    Public Enum WdMovementType
        wdMove
        wdExtend
    End Enum
    Public Enum WdMailMergeMainDocType
        wdCatalog
    End Enum
    Public Enum WdMailMergeDestination
        wdSendToNewDocument
    End Enum
    Public Enum WdColor
        wdColorWhite
    End Enum
    Public Enum WdBorderType
        wdBorderTop
        wdBorderLeft
        wdBorderBottom
        wdBorderRight
        wdBorderVertical
        wdBorderDiagonalDown
        wdBorderDiagonalUp
    End Enum
    Public Enum WdLineStyle
        wdLineStyleNone
    End Enum

    Public Delegate Sub ApplicationEvents4_QuitEventHandler()
    Public Interface ApplicationEvents4_Event
        Event Quit As ApplicationEvents4_QuitEventHandler
    End Interface

    <ProgId("Word.Application")>
    Public Class Application
        Implements ApplicationEvents4_Event
        Friend ReadOnly Open As New List(Of Document)
        Private _active As Document
        Private _visible, _quit As Boolean
        Private _screenUpdating As Boolean = True
        Private Shared _newDocs As Integer

        Public Sub New()
            Documents = New Documents(Me)
            Selection = New Selection()
        End Sub

        Public ReadOnly Property Documents As Documents
        Public ReadOnly Property Selection As Selection
        ''' <summary>There are no dialogs in the stand-in, so the level changes nothing.</summary>
        Public Property DisplayAlerts As WdAlertLevel

        ''' <summary>Reading it after Quit throws, as a vanished application would. Showing writes the visible documents.</summary>
        Public Property Visible As Boolean
            Get
                If _quit Then Throw New InvalidOperationException("Word è stato chiuso")
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If value Then ShowDocuments()
            End Set
        End Property

        ''' <summary>Turning it back on while visible writes the visible documents with the changes made meanwhile.</summary>
        Public Property ScreenUpdating As Boolean
            Get
                Return _screenUpdating
            End Get
            Set(value As Boolean)
                _screenUpdating = value
                If value AndAlso _visible Then ShowDocuments()
            End Set
        End Property

        Public ReadOnly Property ActiveDocument As Document
            Get
                If _active Is Nothing OrElse Not Open.Contains(_active) Then
                    If Open.Count = 0 Then Throw New InvalidOperationException("Nessun documento aperto")
                    _active = Open(Open.Count - 1)
                End If
                Return _active
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return ActiveDocument.ActiveWindow
            End Get
        End Property

        ''' <summary>The stand-in has no window to bring forward.</summary>
        Public Sub Activate()
        End Sub

        ''' <summary>Closes every document without saving it.</summary>
        Public Sub Quit(Optional SaveChanges As Object = Nothing)
            ' The SaveChanges argument is never read, so changes are always discarded, whereas
            ' Word saves the documents when it is given wdSaveChanges.
            Open.Clear()
            _quit = True
            RaiseEvent ApplicationEvents4_Event_Quit()
        End Sub

        Public Event ApplicationEvents4_Event_Quit As ApplicationEvents4_QuitEventHandler Implements ApplicationEvents4_Event.Quit

        Private Sub ShowDocuments()
            For Each d In Open.ToArray
                If d.IsVisible Then d.WriteOutput()
            Next
        End Sub

        Friend Sub Add(doc As Document)
            Open.Add(doc)
            SetActive(doc)
        End Sub

        Friend Sub SetActive(doc As Document)
            _active = doc
            Selection.SetTo(doc.Main, 0, 0)
        End Sub

        Friend Shared Function NewName() As String
            Return "Documento" & Threading.Interlocked.Increment(_newDocs)
        End Function
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Documents
        Private ReadOnly _app As Application

        Friend Sub New(app As Application)
            _app = app
        End Sub

        ''' <summary>
        ''' Only ReadOnly and Visible are taken, and they are the second and third parameters. In
        ''' Word they are the third and twelfth, after ConfirmConversions, so the two agree only
        ''' when callers pass them by name.
        ''' </summary>
        Public Function Open(FileName As String, Optional [ReadOnly] As Object = False, Optional Visible As Object = True) As Document
            Dim doc As New Document(_app, Path.GetFullPath(FileName)) With {.IsReadOnly = CBool([ReadOnly]), .IsVisible = CBool(Visible)}
            DocFile.Read(doc, File.ReadAllLines(doc.FilePath, Output.Utf8))
            doc.Saved = True
            _app.Add(doc)
            Return doc
        End Function
    End Class

    Public MustInherit Class _Document
        Friend ReadOnly App As Application
        Friend ReadOnly FilePath As String
        Friend ReadOnly Name As String
        Friend ReadOnly Main As Story
        Friend Header, Footer As Story
        Friend ReadOnly ShapeList As New List(Of Shape)
        Friend IsReadOnly As Boolean
        Friend IsVisible As Boolean = True
        Friend Protection As String
        Private _output As String
        Private _window As Window
        Private _mailMerge As MailMerge

        Friend Sub New(app As Application, filePath As String)
            Me.App = app
            Me.FilePath = filePath
            Name = If(filePath Is Nothing, Word.Application.NewName(), IO.Path.GetFileName(filePath))
            Main = New Story(Me, WdStoryType.wdMainTextStory)
        End Sub

        Public Property Saved As Boolean = True
        Public ReadOnly Property FullName As String
            Get
                Return If(FilePath, Name)
            End Get
        End Property
        Public ReadOnly Property Application As Application
            Get
                Return App
            End Get
        End Property

        Public Sub Save()
            If FilePath Is Nothing Then Throw New InvalidOperationException("Il documento " & Name & " non ha un file")
            If IsReadOnly Then Throw New IOException(FilePath & " è aperto in sola lettura")
            File.WriteAllText(FilePath, DocFile.Write(Me), Output.Utf8)
            Saved = True
        End Sub

        ''' <summary>Closes without saving; unsaved changes are lost.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            ' SaveChanges is ignored here, whereas Word's Close saves the document when the
            ' argument asks it to.
            App.Open.Remove(CType(Me, Document))
        End Sub

        Public Sub PrintOut()
            WriteOutput()
        End Sub

        ''' <summary>Previewing shows the document, even one opened hidden.</summary>
        Public Sub PrintPreview()
            IsVisible = True
            WriteOutput()
        End Sub

        Friend Sub WriteOutput()
            Output.Write(_output, Name, DocFile.Write(Me))
        End Sub

        ''' <summary>From then on the document's text can no longer be changed.</summary>
        Public Sub Protect(Type As WdProtectionType, Optional NoReset As Object = Nothing, Optional Password As Object = Nothing)
            If Protection IsNot Nothing Then Throw New InvalidOperationException("Il documento è già protetto")
            ' NoReset and Password are ignored, so the protection has no password, whereas in Word
            ' a password given here is then needed to unprotect the document.
            Protection = Type.ToString
            Saved = False
        End Sub

        Public Sub Activate()
            App.SetActive(CType(Me, Document))
        End Sub

        Public Function Range(Optional Start As Object = Nothing, Optional [End] As Object = Nothing) As Word.Range
            Return New Word.Range(Main, If(Start Is Nothing, 0, CInt(Start)), If([End] Is Nothing, Main.Text.Length, CInt([End])))
        End Function

        ''' <summary>Only a percentage of the main text: 100 is its end.</summary>
        Public Function [GoTo](Optional What As Object = Nothing, Optional Which As Object = Nothing, Optional Count As Object = Nothing) As Word.Range
            If What Is Nothing OrElse CType(What, WdGoToItem) <> WdGoToItem.wdGoToPercent Then Throw New NotSupportedException("GoTo: solo wdGoToPercent")
            Dim p = CInt(CLng(Main.Text.Length) * CInt(If(Count, 0)) \ 100)
            Return New Word.Range(Main, p, p)
        End Function

        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables(Main, Enumerable.Range(0, Main.ParseTables.Count))
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                Return New Shapes(ShapeList)
            End Get
        End Property

        ''' <summary>The main text, the first text box (the others follow by NextStoryRange), the header and the footer.</summary>
        Public ReadOnly Property StoryRanges As List(Of Word.Range)
            Get
                Dim lst As New List(Of Word.Range) From {Main.WholeRange}
                If ShapeList.Count > 0 Then lst.Add(ShapeList(0).Frame.WholeRange)
                If Header IsNot Nothing Then lst.Add(Header.WholeRange)
                If Footer IsNot Nothing Then lst.Add(Footer.WholeRange)
                Return lst
            End Get
        End Property

        Public ReadOnly Property Sections As Sections
            Get
                Return New Sections(Me)
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                If _window Is Nothing Then _window = New Window(Me)
                Return _window
            End Get
        End Property

        Public ReadOnly Property MailMerge As MailMerge
            Get
                If _mailMerge Is Nothing Then _mailMerge = New MailMerge(Me)
                Return _mailMerge
            End Get
        End Property

        Friend Function HeaderFooter(footer As Boolean) As Story
            If footer Then
                If Me.Footer Is Nothing Then Me.Footer = New Story(Me, WdStoryType.wdPrimaryFooterStory)
                Return Me.Footer
            End If
            If Header Is Nothing Then Header = New Story(Me, WdStoryType.wdPrimaryHeaderStory)
            Return Header
        End Function
    End Class

    Public Class Document
        Inherits _Document

        Friend Sub New(app As Application, filePath As String)
            MyBase.New(app, filePath)
        End Sub
    End Class

    Public Class Shapes
        Implements IEnumerable
        Private ReadOnly _list As List(Of Shape)

        Friend Sub New(list As List(Of Shape))
            _list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Public Function Item(Index As Object) As Shape
            Return _list(CInt(Index) - 1)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator
        End Function
    End Class

    ''' <summary>A text box: its alternative text and the text in its frame.</summary>
    Public Class Shape
        Friend ReadOnly Frame As Story

        Friend Sub New(doc As _Document, altText As String)
            AlternativeText = altText
            Frame = New Story(doc, WdStoryType.wdTextFrameStory)
        End Sub

        Public Property AlternativeText As String
        Public ReadOnly Property TextFrame As TextFrame
            Get
                Return New TextFrame(Frame)
            End Get
        End Property
    End Class

    Public Class TextFrame
        Private ReadOnly _story As Story

        Friend Sub New(story As Story)
            _story = story
        End Sub

        Public ReadOnly Property TextRange As Word.Range
            Get
                Return _story.WholeRange
            End Get
        End Property
        Public ReadOnly Property HasText As Boolean
            Get
                Return _story.Text.Length > 0
            End Get
        End Property
    End Class

    Public Class Sections
        Private ReadOnly _doc As _Document

        Friend Sub New(doc As _Document)
            _doc = doc
        End Sub

        ''' <summary>A document of the stand-in is one section.</summary>
        Public Function Item(Index As Integer) As Section
            If Index <> 1 Then Throw New ArgumentOutOfRangeException(NameOf(Index))
            Return New Section(_doc)
        End Function
    End Class

    Public Class Section
        Private ReadOnly _doc As _Document

        Friend Sub New(doc As _Document)
            _doc = doc
        End Sub

        Public ReadOnly Property Headers As HeadersFooters
            Get
                Return New HeadersFooters(_doc, False)
            End Get
        End Property
        Public ReadOnly Property Footers As HeadersFooters
            Get
                Return New HeadersFooters(_doc, True)
            End Get
        End Property
    End Class

    Public Class HeadersFooters
        Private ReadOnly _doc As _Document
        Private ReadOnly _footer As Boolean

        Friend Sub New(doc As _Document, footer As Boolean)
            _doc = doc
            _footer = footer
        End Sub

        Public Function Item(Index As WdHeaderFooterIndex) As HeaderFooter
            ' The index is not read, so every index gives the primary header or footer; Word also
            ' keeps separate first-page and even-page headers and footers.
            Return New HeaderFooter(_doc.HeaderFooter(_footer))
        End Function
    End Class

    Public Class HeaderFooter
        Private ReadOnly _story As Story

        Friend Sub New(story As Story)
            _story = story
        End Sub

        Public ReadOnly Property Range As Word.Range
            Get
                Return _story.WholeRange
            End Get
        End Property
    End Class

    Public Class Window
        Friend Sub New(doc As _Document)
            ActivePane = New Pane(doc)
        End Sub

        Public ReadOnly Property ActivePane As Pane
    End Class

    Public Class Pane
        Friend Sub New(doc As _Document)
            View = New View(doc)
        End Sub

        Public ReadOnly Property View As View
    End Class

    Public Class View
        Private ReadOnly _doc As _Document
        Private _seek As WdSeekView

        Friend Sub New(doc As _Document)
            _doc = doc
        End Sub

        ''' <summary>The stand-in has one layout; the type is only kept.</summary>
        Public Property Type As WdViewType

        ''' <summary>Puts the selection at the start of the main text, the header or the footer.</summary>
        Public Property SeekView As WdSeekView
            Get
                Return _seek
            End Get
            Set(value As WdSeekView)
                _seek = value
                Dim st = If(value = WdSeekView.wdSeekMainDocument, _doc.Main, _doc.HeaderFooter(value = WdSeekView.wdSeekCurrentPageFooter))
                _doc.App.Selection.SetTo(st, 0, 0)
            End Set
        End Property
    End Class

    ''' <summary>Catalog merge into a new document: the main text once per record, «field» replaced by the record's
    ''' value. The data source is a workbook of the Excel stand-in: row 1 holds the field names, each later row up to
    ''' the last filled one is a record (empty rows too). The connection string is not needed; the sheet is the one
    ''' named in the SQL statement (`Foglio1$`), else the first.</summary>
    Public Class MailMerge
        Private ReadOnly _doc As _Document
        Private _source, _sql As String

        Friend Sub New(doc As _Document)
            _doc = doc
        End Sub

        Public Property MainDocumentType As WdMailMergeMainDocType
        Public Property Destination As WdMailMergeDestination
        Public Property SuppressBlankLines As Boolean
        Public ReadOnly Property DataSource As New MailMergeDataSource

        Public Sub OpenDataSource(Name As String, Optional a2 As Object = Nothing, Optional a3 As Object = Nothing, Optional a4 As Object = Nothing,
                                  Optional a5 As Object = Nothing, Optional a6 As Object = Nothing, Optional a7 As Object = Nothing,
                                  Optional a8 As Object = Nothing, Optional a9 As Object = Nothing, Optional a10 As Object = Nothing,
                                  Optional a11 As Object = Nothing, Optional Connection As Object = Nothing, Optional SQLStatement As Object = Nothing)
            _source = Name
            _sql = CStr(SQLStatement)
        End Sub

        ''' <summary>
        ''' MainDocumentType, Destination and Pause are not read, so every merge runs as a catalog
        ''' into a new document, whereas Word also merges letters and can send the result to a
        ''' printer or to e-mail.
        ''' </summary>
        Public Sub Execute(Optional Pause As Object = Nothing)
            If SuppressBlankLines Then Throw New NotSupportedException("SuppressBlankLines")
            If _source Is Nothing Then Throw New InvalidOperationException("Nessuna origine dati")
            Dim wb = Excel.Workbook.LoadFile(_source)
            Dim m = Regex.Match(If(_sql, ""), "from\s+[`\[]?([^`\]$]+)\$?[`\]]?", RegexOptions.IgnoreCase)
            Dim sheet = If(m.Success, wb.Sheets(m.Groups(1).Value), wb.Sheets(1))
            Dim b = sheet.UsedBounds()
            Dim fields As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For c = 1 To If(b Is Nothing, 0, b(3))
                Dim h = sheet.GetCell(1, c)
                If h IsNot Nothing Then fields(CStr(h).Trim) = c
            Next
            Dim last = If(b Is Nothing, 1, b(2))
            ' LastRecord below 1 (Word's -16) means up to the last record.
            If DataSource.LastRecord > 0 Then last = Math.Min(last, DataSource.LastRecord + 1)
            Dim template = _doc.Main.Text
            Dim sb As New StringBuilder
            For rec = DataSource.FirstRecord + 1 To last
                Dim r = rec
                sb.Append(Regex.Replace(template, "«([^»]+)»",
                    Function(f)
                        If Not fields.ContainsKey(f.Groups(1).Value) Then Throw New InvalidOperationException("Campo " & f.Value & " assente nell'origine dati")
                        Dim v = sheet.GetCell(r, fields(f.Groups(1).Value))
                        Return If(v Is Nothing, "", Story.Normalize(CStr(v), True))
                    End Function))
            Next
            Dim doc As New Document(_doc.App, Nothing)
            doc.Main.Text = sb.ToString
            _doc.App.Add(doc)
        End Sub
    End Class

    Public Class MailMergeDataSource
        Public Property FirstRecord As Integer = 1
        Public Property LastRecord As Integer = -16
    End Class

    ''' <summary>Reads and writes the text form of a document (see the top of this file).</summary>
    Friend Module DocFile
        Friend Sub Read(doc As _Document, lines As String())
            Dim main As New StringBuilder
            Dim block As String = Nothing, arg As String = Nothing
            Dim buf As New List(Of String)
            Dim rowFormats As New List(Of Tuple(Of Integer, Integer, String))
            Dim pendingRow As String = Nothing
            For n = 0 To lines.Length - 1
                Dim line = lines(n)
                If line.StartsWith("#") AndAlso Not line.StartsWith("##") Then
                    Dim word = line.Split(" "c)(0), rest = line.Substring(word.Length).Trim
                    Dim allowed = If(block Is Nothing, word <> "#end" AndAlso word <> "#row", word = "#end" OrElse (block = "#table" AndAlso word = "#row"))
                    Select Case If(allowed, word, "?")
                        Case "#protect" : doc.Protection = rest
                        Case "#shape", "#table", "#header", "#footer" : block = word : arg = rest : buf.Clear()
                        Case "#row" : pendingRow = rest
                        Case "#end"
                            Select Case block
                                Case "#shape"
                                    Dim s As New Shape(doc, arg)
                                    s.Frame.Text = String.Join(vbCr, buf)
                                    doc.ShapeList.Add(s)
                                Case "#header", "#footer"
                                    doc.HeaderFooter(block = "#footer").Text = String.Join(vbCr, buf)
                            End Select
                            block = Nothing
                        Case Else
                            Throw New FormatException(doc.FullName & " riga " & (n + 1) & ": " & line)
                    End Select
                    Continue For
                End If
                If line.StartsWith("##") Then line = line.Substring(1)
                Select Case block
                    Case Nothing : main.Append(line).Append(vbCr)
                    Case "#table"
                        Dim p0 = main.Length
                        For Each cell In SplitRow(line)
                            main.Append(cell).Append(Story.CellEnd)
                        Next
                        main.Append(Story.RowEnd)
                        If pendingRow IsNot Nothing Then rowFormats.Add(Tuple.Create(p0, main.Length, pendingRow))
                        pendingRow = Nothing
                    Case Else : buf.Add(line)
                End Select
            Next
            If block IsNot Nothing Then Throw New FormatException(doc.FullName & ": manca #end dopo " & block)
            doc.Main.Text = main.ToString
            For Each f In rowFormats
                For Each kv In f.Item3.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim i = kv.IndexOf("="c)
                    doc.Main.SetFormat(f.Item1, f.Item2, kv.Substring(0, i), kv.Substring(i + 1))
                Next
            Next
        End Sub

        Private Function SplitRow(line As String) As List(Of String)
            Dim cells As New List(Of String)
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            While i < line.Length
                If line(i) = "\"c AndAlso i + 1 < line.Length Then
                    i += 1
                    sb.Append(line(i))
                ElseIf line(i) = "|"c Then
                    cells.Add(sb.ToString) : sb.Clear()
                Else
                    sb.Append(line(i))
                End If
                i += 1
            End While
            cells.Add(sb.ToString)
            Return cells
        End Function

        Friend Function Write(doc As _Document) As String
            Dim sb As New StringBuilder
            If doc.Protection IsNot Nothing Then sb.Append("#protect ").Append(doc.Protection).Append(vbLf)
            Dim t = doc.Main.Text, pos = 0
            For Each table In doc.Main.ParseTables
                For i = 0 To table.Count - 1
                    Dim row = table(i)
                    Paragraphs(sb, t.Substring(pos, row.P0 - pos))
                    If i = 0 Then sb.Append("#table").Append(vbLf)
                    Dim fmt = doc.Main.FormatsOf(row.P0, row.P1)
                    If fmt.Count > 0 Then sb.Append("#row ").Append(String.Join(" ", fmt.Select(Function(kv) kv.Key & "=" & kv.Value))).Append(vbLf)
                    sb.Append(String.Join("|", row.Cells.Select(Function(c) t.Substring(c(0), c(1) - c(0) - 2).Replace("\", "\\").Replace("|", "\|")))).Append(vbLf)
                    If i = table.Count - 1 Then sb.Append("#end").Append(vbLf)
                    pos = row.P1
                Next
            Next
            Paragraphs(sb, t.Substring(pos))
            For Each hf In {doc.Header, doc.Footer}
                If hf Is Nothing Then Continue For
                sb.Append(If(hf Is doc.Header, "#header", "#footer")).Append(vbLf)
                If hf.Text <> "" Then Paragraphs(sb, hf.Text & vbCr)
                sb.Append("#end").Append(vbLf)
            Next
            For Each s In doc.ShapeList
                sb.Append("#shape ").Append(s.AlternativeText).Append(vbLf)
                If s.Frame.Text <> "" Then Paragraphs(sb, s.Frame.Text & vbCr)
                sb.Append("#end").Append(vbLf)
            Next
            Return sb.ToString
        End Function

        ''' <summary>One line per paragraph; text after the last paragraph mark is a paragraph too.</summary>
        Private Sub Paragraphs(sb As StringBuilder, text As String)
            If text = "" Then Return
            If text.EndsWith(vbCr) Then text = text.Substring(0, text.Length - 1)
            For Each p In text.Split(ChrW(13))
                sb.Append(If(p.StartsWith("#"), "#" & p, p)).Append(vbLf)
            Next
        End Sub
    End Module

End Namespace
