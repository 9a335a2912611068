' Wraps one Word interop document and exposes saving, closing, printing, protection, appending
' another file, table lookup, find, and placeholder replacement on it. It also provides small
' helpers that move and type through the owning application's selection. Most members cast the
' stored document to Word._Document, and many of them drive the shared Application.Selection, so
' they act on whatever that selection holds; several activate the document first for that reason.
' The fast replacement path has two steps: call ndAnalyze once to snapshot every story range and
' the text of header or footer shapes into clsStoryRange items, then pass that list to
' ndReplaceEveryWhereSuperFast or ndReplaceHeaderPie, which only touch ranges whose snapshot text
' contains the placeholder. Placeholders have the form $Key_Column$, built from a clsReplacePar
' key and a DataRow column name, and $__oggiL$ stands for today's date.
Imports Word = Microsoft.Office.Interop.Word
Imports System.IO

Namespace nsOffice
Public Class clsWordDoc

#Region "Declarations"
    ''' <summary>
    ''' The wrapped interop document; every document-level call goes through it, usually cast to
    ''' Word._Document.
    ''' </summary>
    Dim _base As Word.Document
    ''' <summary>
    ''' Owning application wrapper, used for visibility, opening other documents, copy and paste,
    ''' and the Selection that fnDelete and the nested helpers move.
    ''' </summary>
    Dim _wordApp As clsWordApp

    ''' <summary>
    ''' Friend, so instances are built by code in the same assembly rather than by outside callers.
    ''' </summary>
    Friend Sub New(wordApp As clsWordApp, doc As Word.Document)
        MyBase.New()

        Me._base = doc
        Me._wordApp = wordApp
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property ndBase() As Word.Document
        Get
            Return Me._base
        End Get
    End Property
    Public ReadOnly Property ndWordApp() As clsWordApp
        Get
            Return Me._wordApp
        End Get
    End Property
    ''' <summary>
    ''' Pass-through of Word's FullName, read through the _Document interface like the other
    ''' members.
    ''' </summary>
    Public ReadOnly Property ndFullName() As String
        Get
            Dim doc As Word._Document = Me._base
            Return doc.FullName
        End Get
    End Property
    '******
    Private _move As New clsMove(Me)
    ''' <summary>
    ''' Returns the same clsMove instance on every call; the field initializer can pass Me because
    ''' VB runs initializers after MyBase.New.
    ''' </summary>
    Public Function fnMove() As clsMove
        Return Me._move
    End Function
    '***
    Private _write As New clsWrite(Me)
    ''' <summary>
    ''' Returns the single clsWrite instance created with this document, the same way fnMove does.
    ''' </summary>
    Public Function fnWrite() As clsWrite
        Return Me._write
    End Function
    '******
    Public Property ndVisibleApp() As Boolean
        Get
            ' Delegates to the application wrapper, so the document itself keeps no visibility
            ' state.
            Return ndWordApp.ndVisible
        End Get
        Set(value As Boolean)
            ndWordApp.ndVisible = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Word's Saved flag; setting it to True makes Word treat the document as unchanged, so a later
    ''' close does not ask about saving.
    ''' </summary>
    Public Property ndSaved() As Boolean
        Get
            Dim doc As Word._Document = Me._base
            Return doc.Saved
        End Get
        Set(value As Boolean)
            Dim doc As Word._Document = Me._base
            doc.Saved = value
        End Set
    End Property

    Public Sub fnSave()
        Dim doc As Word._Document = Me._base
        ' Save writes to the document's current file.
        doc.Save()
    End Sub
    Public Sub fnClose()
        ' Calling through _Document avoids the clash between Document's Close method and its Close
        ' event; with no arguments Word applies its default handling of unsaved changes.
        Dim doc As Word._Document = Me._base
        doc.Close()
    End Sub
    Public Sub fnPrintPreview()
        Dim doc As Word._Document = Me._base
        ' Switches the document's window into print preview; nothing is printed.
        doc.PrintPreview()
    End Sub
    Public Sub fnPrint()
        Dim doc As Word._Document = Me._base
        ' PrintOut with no arguments prints the whole document with Word's current print settings.
        doc.PrintOut()
    End Sub

    ''' <summary>
    ''' Copies the whole content of another file to the end of this document through the system
    ''' clipboard, which replaces whatever the clipboard held. The file is opened through the
    ''' wordApp argument, which need not be this document's own application. Copy has to run before
    ''' fnClose, because the source range belongs to the document being closed.
    ''' </summary>
    Public Sub fnAppend(wordApp As clsWordApp, fullName As String, insertBreakPage As Boolean)
        'apro il documento
        Dim wordDocCpy As clsWordDoc = wordApp.fnOpenDoc(fullName, False)

        'mi metto in fondo al documento corrente
        'documento da copiare
        wordDocCpy.ndBase.Range.Copy()
        ' The copied content stays on the clipboard after the source document is closed, so the
        ' paste below still works.
        wordDocCpy.fnClose()

        'documento corrente
        Dim rng As Word.Range = ndBase.GoTo(What:=Word.WdGoToItem.wdGoToPercent, Which:=Word.WdGoToDirection.wdGoToAbsolute, Count:=100)
        ' GoTo with wdGoToPercent and Count 100 returns a range at the end of the document;
        ' putting the break there makes the appended content start on a new page.
        If insertBreakPage Then
            'inserisco un salto pagina
            rng.InsertBreak(Word.WdBreakType.wdPageBreak)
        End If
        ' Pastes the clipboard content at the end-of-document range, after the optional page
        ' break.
        rng.Paste()
    End Sub

    ''' <summary>
    ''' Finds a table by the text of its first cell, which must start with tableName. It scans
    ''' top-level tables in order, and for each one that does not match it also checks that table's
    ''' directly nested tables, one level deep only. The first match wins, and the method returns
    ''' Nothing when no table matches. Word cell text ends with an end-of-cell marker, so a prefix
    ''' test matches it where an equality test against the bare name would not.
    ''' </summary>
    Public Function fnFindTable(tableName As String) As clsWordTable
        'scorro tutte le tabelle
        For i = 1 To CType(Me._base, Word._Document).Tables.Count
            ' Word collections are 1-based, so the loop runs from 1 to Count inclusive.
            If nsGen._string.fnStartsWith(CType(Me._base, Word._Document).Tables.Item(i).Cell(1, 1).Range.Text, tableName) Then
                ' A new wrapper is built on every call, so two lookups of the same table return
                ' distinct clsWordTable objects.
                Return New clsWordTable(Me, CType(Me.ndBase, Word._Document).Tables.Item(i))
            Else
                'controllo se è presente una tabella nella tabella corrente
                'scorro tutte le tabelle
                If CType(Me._base, Word._Document).Tables.Item(i).Tables.Count > 0 Then
                    ' Only tables nested directly in the current top-level table are checked;
                    ' deeper levels are not visited.
                    For j = 1 To CType(Me._base, Word._Document).Tables.Item(i).Tables.Count
                        If nsGen._string.fnStartsWith(CType(Me._base, Word._Document).Tables.Item(i).Tables.Item(j).Cell(1, 1).Range.Text, tableName) Then
                            Return New clsWordTable(Me, CType(Me.ndBase, Word._Document).Tables.Item(i).Tables.Item(j))
                        End If
                    Next
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Passes the protection request straight to Word; noReset only matters for form-field
    ''' protection, where True keeps the current field values.
    ''' </summary>
    Public Sub fnProtect(type As Word.WdProtectionType, noReset As Boolean, Optional pwd As String = "")
        Dim doc As Word._Document = Me._base
        doc.Protect(Type:=type, NoReset:=noReset, Password:=pwd)
    End Sub
#End Region

#Region "Find - Replace"
    ''' <summary>
    ''' Activates this document so Application.Selection belongs to it, then runs Find from the
    ''' selection. On a hit Word moves the selection onto the found text, and the caller reads the
    ''' result from the Selection, since nothing is returned. With onlySelection the search stops at
    ''' the end of the searched range instead of wrapping around to the start.
    ''' </summary>
    Public Sub fnFind(strFind As String, Optional onlySelection As Boolean = False)
        Dim rngNdx As Word.Range = Nothing

        Dim doc As Word._Document = Me._base
        doc.Activate()

        If strFind.Length > 255 Then
            With doc.Application.Selection.Find
                .ClearFormatting()
                .Text = strFind
                .Replacement.Text = ""
                .Forward = True
                If onlySelection = True Then
                    .Wrap = Word.WdFindWrap.wdFindStop
                Else
                    .Wrap = Word.WdFindWrap.wdFindContinue
                End If
                .Format = False
                .MatchCase = False
                .MatchWholeWord = False
                .MatchWildcards = False
                .MatchSoundsLike = False
                .MatchAllWordForms = False
            End With
            ' In the long-text branch the Find is executed after the options block rather than
            ' inside it.
            doc.Application.Selection.Find.Execute()

        Else
            With doc.Application.Selection.Find
                .ClearFormatting()
                .Replacement.ClearFormatting()
                .Text = strFind
                .Forward = True
                If onlySelection = True Then
                    .Wrap = Word.WdFindWrap.wdFindStop
                Else
                    .Wrap = Word.WdFindWrap.wdFindContinue
                End If
                .Format = False
                .MatchCase = False
                .MatchWholeWord = False
                .MatchWildcards = False
                .MatchSoundsLike = False
                .MatchAllWordForms = False
                .Execute()
            End With
        End If
    End Sub
    ''' <summary>
    ''' Selecting rng first makes the Selection's Find start from that range, and wdFindContinue
    ''' lets it wrap through the rest of the story. On a hit the Selection becomes the placeholder
    ''' text, which ndReplaceHeaderPie then uses as its paste target.
    ''' </summary>
    Public Sub ndFind(strFind As String, rng As Word.Range)
        rng.Select()

        With rng.Application.Selection.Find
            .ClearFormatting()
            .Replacement.ClearFormatting()
            .Text = strFind
            .Forward = True
            .Wrap = Word.WdFindWrap.wdFindContinue
            .Format = False
            .MatchCase = False
            .MatchWholeWord = False
            .MatchWildcards = False
            .MatchSoundsLike = False
            .MatchAllWordForms = False
            .Execute()
        End With
    End Sub

    ''' <summary>
    ''' False makes callers get a compiler warning rather than an error.
    ''' </summary>
    <Obsolete("Sostituita dalla ndReplaceEveryWhereSuperFast (bisogna vedere di implementare le opzioni aggiuntive se necessario)", False)>
    Public Sub fnReplace(oldStr As String, newStr As String, Optional onlySelection As Boolean = False, Optional mantainSelection As Boolean = False, Optional replaceHeaderAndFooter As Boolean = False)
        'sostituisco tutti gli "a capo" fatti con un doppio carattere con un carattere solo
        newStr = newStr.Replace(vbCrLf, vbCr)

        ' Replaces every oldStr through the document's Selection. Newlines are first reduced to a
        ' single CR, because Word marks a paragraph with CR alone, so "a" & vbCrLf & "b" becomes
        ' two paragraphs rather than an extra empty character.
        Dim rngNdx As Word.Range = Nothing

        Dim doc As Word._Document = Me._base
        doc.Activate()

        'recupero il range attuale
        If mantainSelection = True Then
            ' Keeps the caller's selection so that it can be restored at the end, after Find has
            ' moved the selection onto the last match.
            rngNdx = doc.Application.Selection.Range()
        End If

        ' Word's Replacement.Text accepts at most 255 characters, so longer texts are written by
        ' finding each occurrence and assigning the text to the selection directly.
        If newStr.Length > 255 Then
            With doc.Application.Selection.Find
                .ClearFormatting()
                .Text = oldStr
                .Replacement.Text = ""
                .Forward = True
                If onlySelection = True Then
                    .Wrap = Word.WdFindWrap.wdFindStop
                Else
                    .Wrap = Word.WdFindWrap.wdFindContinue
                End If
                .Format = False
                .MatchCase = False
                .MatchWholeWord = False
                .MatchWildcards = False
                .MatchSoundsLike = False
                .MatchAllWordForms = False
            End With
            ' Each successful Execute selects the next match, and assigning Text overwrites it;
            ' the loop ends when Execute finds nothing more.
            While doc.Application.Selection.Find.Execute()
                doc.Application.Selection.Range.Text = newStr
            End While

            ' SeekView moves the active pane into the current page's header and then its footer,
            ' so the same Find settings run there; the view is set back to the main document
            ' afterwards.
            If replaceHeaderAndFooter = True Then
                'cerco gli header
                doc.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekCurrentPageHeader
                While doc.Application.Selection.Find.Execute()
                    doc.Application.Selection.Range.Text = newStr
                End While

                'cerco i footer e i piè d pagina
                doc.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekCurrentPageFooter
                While doc.Application.Selection.Find.Execute()
                    doc.Application.Selection.Range.Text = newStr
                End While

                doc.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekMainDocument
            End If

        Else
            ' Short texts are replaced in one wdReplaceAll call.
            With doc.Application.Selection.Find
                .ClearFormatting()
                .Replacement.ClearFormatting()
                .Text = oldStr
                .Replacement.Text = newStr
                .Forward = True
                If onlySelection = True Then
                    .Wrap = Word.WdFindWrap.wdFindStop
                Else
                    .Wrap = Word.WdFindWrap.wdFindContinue
                End If
                .Format = False
                .MatchCase = False
                .MatchWholeWord = False
                .MatchWildcards = False
                .MatchSoundsLike = False
                .MatchAllWordForms = False
                .Execute(Replace:=Word.WdReplace.wdReplaceAll)

                ' Only the header and footer of the current page are visited.
                If replaceHeaderAndFooter = True Then
                    'cerco gli header
                    doc.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekCurrentPageHeader
                    .Execute(Replace:=Word.WdReplace.wdReplaceAll)

                    'cerco i footer e i piè d pagina
                    doc.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekCurrentPageFooter
                    .Execute(Replace:=Word.WdReplace.wdReplaceAll)

                    doc.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekMainDocument
                End If
            End With

        End If

        'recupero il range attuale
        If mantainSelection = True Then
            ' Reselects the range saved before the search.
            rngNdx.Select()
        End If

    End Sub

    ''' <summary>
    ''' Walks every story in the document: each StoryRanges item is the first story of its type, and
    ''' NextStoryRange follows the linked stories of that type, such as the headers of later
    ''' sections, until it returns Nothing. For header and footer stories it also replaces text
    ''' inside the shapes anchored there. Assigning rngStory inside the loop does not change which
    ''' item For Each yields next.
    ''' </summary>
    <Obsolete("Sostituita dalla ndReplaceEveryWhereSuperFast", False)>
    Public Sub fnReplaceEveryWhere(oldStr As String, newStr As String)
        'http://support.microsoft.com/kb/224341/en-us
        'https://msdn.microsoft.com/en-us/library/microsoft.office.interop.word.wdstorytype(v=office.11).aspx
        For Each rngStory As Word.Range In ndBase.StoryRanges()
            Do
                ndSearchAndReplaceInStory(rngStory, oldStr, newStr)
                ' Check for any shapes.
                Dim currentShape As Object

                'http://stackoverflow.com/questions/2325471/replace-text-in-all-word-documents

                ' Shapes within a shape and all linked text boxes must be 
                ' processed through the shape parent. 
                ' This loop processes through any shapes and all linked textboxes       
                On Error Resume Next
                ' These six header and footer story types are the only ones whose anchored shapes
                ' are visited. Errors raised while reading shapes, for example a shape without a
                ' text frame, are ignored until On Error GoTo 0.
                Select Case rngStory.StoryType
                    Case Word.WdStoryType.wdEvenPagesFooterStory, Word.WdStoryType.wdEvenPagesHeaderStory, Word.WdStoryType.wdFirstPageFooterStory, Word.WdStoryType.wdFirstPageHeaderStory, Word.WdStoryType.wdPrimaryFooterStory, Word.WdStoryType.wdPrimaryHeaderStory
                        If rngStory.ShapeRange.Count > 0 Then
                            For Each currentShape In rngStory.ShapeRange()
                                If (currentShape.TextFrame.HasText) Then
                                    ndSearchAndReplaceInStory(currentShape.TextFrame.TextRange, oldStr, newStr)
                                End If
                            Next
                        End If
                End Select
                ' Turns normal error handling back on before moving to the next linked story.
                On Error GoTo 0
                rngStory = rngStory.NextStoryRange()
            Loop Until rngStory Is Nothing
        Next
    End Sub
    ''' <summary>
    ''' Fills placeholders from a clsReplacePar: first $__oggiL$ becomes today's date (two-digit
    ''' day, month name in the current culture, four-digit year), then for each non-Nothing row
    ''' every column gives a $Key_Column$ placeholder. The value is chosen in this order: an
    ''' lstFormat entry, DBNull as empty text, Decimal as "#,0.00", Date as dd/MM/yyyy, Boolean as
    ''' "sì" or "no", Byte() left unreplaced, and anything else through CStr. Uppercasing applies
    ''' only to the format branch and the CStr branch.
    ''' </summary>
    <Obsolete("Sostituita dalla ndReplaceEveryWhereSuperFast", False)>
    Public Sub fnReplace(par As clsReplacePar, Optional tuttoMaiuscolo As Boolean = False)
        'come prima cosa sostituisco $__oggiL$
        fnReplace("$__oggiL$", Now.Date.ToString("dd MMMM yyyy"), False, False, False)
        For Each kvp As KeyValuePair(Of String, DataRow) In par.lstDataRow
            Dim rowTmp = kvp.Value
            If IsNothing(rowTmp) = False Then
                'scorro tutte le colonne della datarow e cerco $NomeTabella_NomeCampo$ e lo sostituisco con il valore del campo
                Dim strStr As String
                For j = 0 To rowTmp.Table.Columns.Count - 1
                    strStr = kvp.Key & "_" & rowTmp.Table.Columns(j).ColumnName
                    If par.lstFormat.ContainsKey(strStr) Then
                        ' The format string is spliced into a composite format; for example, an
                        ' entry "N0" gives "{0:N0}", which turns 1234.5 into 1,235 under en-US
                        ' separators.
                        Dim strStrValue As String = String.Format("{0:" & par.lstFormat(strStr) & "}", rowTmp(j))
                        If tuttoMaiuscolo Then
                            strStrValue = strStrValue.ToUpper
                        End If
                        'ho usato il formato $nomeTabella_nomeCampo$, perchè la funzione stringa.Format non va bene
                        fnReplace("$" & strStr & "$", strStrValue, False, False, False)

                    ElseIf IsDBNull(rowTmp(j)) Then
                        fnReplace("$" & strStr & "$", "", False, False, False)

                    ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Decimal) Then
                        ' For example, 1234.5 becomes 1,234.50, with the group and decimal
                        ' separators taken from the current culture.
                        fnReplace("$" & strStr & "$", CType(rowTmp(j), Decimal).ToString("#,0.00"), False, False, False)
                    ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Date) Then
                        fnReplace("$" & strStr & "$", CType(rowTmp(j), Date).ToString("dd/MM/yyyy"), False, False, False)
                    ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Boolean) Then
                        fnReplace("$" & strStr & "$", IIf(CType(rowTmp(j), Boolean), "sì", "no"), False, False, False)
                    ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Byte()) Then
                        '******
                    Else
                        Dim strStrValue As String = CStr(rowTmp(j))
                        If tuttoMaiuscolo Then
                            strStrValue = strStrValue.ToUpper
                        End If
                        fnReplace("$" & strStr & "$", strStrValue, False, False, False)
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Applies the same column-to-text rules as the fnReplace overload, but through
    ''' fnReplaceEveryWhere, so headers, footers, linked stories and header shapes are all covered.
    ''' </summary>
    <Obsolete("Sostituita dalla ndReplaceEveryWhereSuperFast", False)>
    Public Sub fnReplaceEveryWhere(par As clsReplacePar, Optional tuttoMaiuscolo As Boolean = False)
        'come prima cosa sostituisco $__oggiL$
        fnReplaceEveryWhere("$__oggiL$", Now.Date.ToString("dd MMMM yyyy"))
        For Each kvp As KeyValuePair(Of String, DataRow) In par.lstDataRow
            Dim rowTmp = kvp.Value
            'scorro tutte le colonne della datarow e cerco $NomeTabella_NomeCampo$ e lo sostituisco con il valore del campo
            Dim strStr As String
            For j = 0 To rowTmp.Table.Columns.Count - 1
                strStr = kvp.Key & "_" & rowTmp.Table.Columns(j).ColumnName
                If par.lstFormat.ContainsKey(strStr) Then
                    Dim strStrValue As String = String.Format("{0:" & par.lstFormat(strStr) & "}", rowTmp(j))
                    If tuttoMaiuscolo Then
                        strStrValue = strStrValue.ToUpper
                    End If
                    'ho usato il formato $nomeTabella_nomeCampo$, perchè la funzione stringa.Format non va bene
                    fnReplaceEveryWhere("$" & strStr & "$", strStrValue)

                ElseIf IsDBNull(rowTmp(j)) Then
                    fnReplaceEveryWhere("$" & strStr & "$", "")

                ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Decimal) Then
                    fnReplaceEveryWhere("$" & strStr & "$", CType(rowTmp(j), Decimal).ToString("#,0.00"))
                ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Date) Then
                    fnReplaceEveryWhere("$" & strStr & "$", CType(rowTmp(j), Date).ToString("dd/MM/yyyy"))
                ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Boolean) Then
                    fnReplaceEveryWhere("$" & strStr & "$", IIf(CType(rowTmp(j), Boolean), "sì", "no"))
                ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Byte()) Then
                    '******
                Else
                    Dim strStrValue As String = CStr(rowTmp(j))
                    If tuttoMaiuscolo Then
                        strStrValue = strStrValue.ToUpper
                    End If
                    fnReplaceEveryWhere("$" & strStr & "$", strStrValue)
                End If

            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds the snapshot list that the fast replacement methods take. It walks the stories and
    ''' header or footer shapes in the same order as fnReplaceEveryWhere, and each clsStoryRange
    ''' records its range's text at that moment.
    ''' </summary>
    Public Function ndAnalyze() As List(Of clsStoryRange)
        Dim lstTmp As New List(Of clsStoryRange)
        For Each rngStory As Word.Range In ndBase.StoryRanges()
            Do
                lstTmp.Add(New clsStoryRange(rngStory))
                ' Check for any shapes.
                Dim currentShape As Object

                'http://stackoverflow.com/questions/2325471/replace-text-in-all-word-documents

                ' Shapes within a shape and all linked text boxes must be 
                ' processed through the shape parent. 
                ' This loop processes through any shapes and all linked textboxes       
                On Error Resume Next
                Select Case rngStory.StoryType
                    Case Word.WdStoryType.wdEvenPagesFooterStory, Word.WdStoryType.wdEvenPagesHeaderStory, Word.WdStoryType.wdFirstPageFooterStory, Word.WdStoryType.wdFirstPageHeaderStory, Word.WdStoryType.wdPrimaryFooterStory, Word.WdStoryType.wdPrimaryHeaderStory
                        If rngStory.ShapeRange.Count > 0 Then
                            For Each currentShape In rngStory.ShapeRange()
                                If (currentShape.TextFrame.HasText) Then
                                    lstTmp.Add(New clsStoryRange(currentShape.TextFrame.TextRange))
                                End If
                            Next
                        End If
                End Select
                On Error GoTo 0
                rngStory = rngStory.NextStoryRange()
            Loop Until rngStory Is Nothing
        Next
        Return lstTmp
    End Function
    ''' <summary>
    ''' Same placeholder scheme as the older fnReplace overloads, with these differences: a
    ''' format-based value is not uppercased, DBNull gives stringaSeVuoto, and in the CStr branch a
    ''' value that ends up empty is also replaced by stringaSeVuoto.
    ''' </summary>
    Public Sub ndReplaceEveryWhereSuperFast(lst As List(Of clsStoryRange), par As clsReplacePar, Optional tuttoMaiuscolo As Boolean = False, Optional replaceVbCrLf As Boolean = False, Optional stringaSeVuoto As String = "")
        'come prima cosa sostituisco $__oggiL$        
        ndReplaceEveryWhereSuperFast(lst, "$__oggiL$", Now.Date.ToString("dd MMMM yyyy"))
        For Each kvp As KeyValuePair(Of String, DataRow) In par.lstDataRow
            Dim rowTmp = kvp.Value
            'scorro tutte le colonne della datarow e cerco $NomeTabella_NomeCampo$ e lo sostituisco con il valore del campo
            Dim strStr As String
            For j = 0 To rowTmp.Table.Columns.Count - 1
                strStr = kvp.Key & "_" & rowTmp.Table.Columns(j).ColumnName
                If par.lstFormat.ContainsKey(strStr) Then
                    'ho usato il formato $nomeTabella_nomeCampo$, perchè la funzione stringa.Format non va bene
                    ndReplaceEveryWhereSuperFast(lst, "$" & strStr & "$", String.Format("{0:" & par.lstFormat(strStr) & "}", rowTmp(j)))
                ElseIf IsDBNull(rowTmp(j)) Then
                    ndReplaceEveryWhereSuperFast(lst, "$" & strStr & "$", stringaSeVuoto)
                ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Decimal) Then
                    ndReplaceEveryWhereSuperFast(lst, "$" & strStr & "$", CType(rowTmp(j), Decimal).ToString("#,0.00"))
                ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Date) Then
                    ndReplaceEveryWhereSuperFast(lst, "$" & strStr & "$", CType(rowTmp(j), Date).ToString("dd/MM/yyyy"))
                ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Boolean) Then
                    ndReplaceEveryWhereSuperFast(lst, "$" & strStr & "$", IIf(CType(rowTmp(j), Boolean), "sì", "no"))
                ElseIf rowTmp.Table.Columns(j).DataType Is GetType(Byte()) Then
                    '******
                Else
                    Dim strStrValue As String = CStr(rowTmp(j))
                    If tuttoMaiuscolo Then
                        strStrValue = strStrValue.ToUpper
                    End If
                    If replaceVbCrLf Then
                        ' vbVerticalTab is Chr(11), which Word shows as a manual line break, so
                        ' "A" & vbCrLf & "B" stays in one paragraph on two lines.
                        strStrValue = strStrValue.Replace(vbCrLf, vbVerticalTab)
                    End If
                    If strStrValue = "" AndAlso stringaSeVuoto <> "" Then
                        strStrValue = stringaSeVuoto
                    End If
                    ndReplaceEveryWhereSuperFast(lst, "$" & strStr & "$", strStrValue)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Each range is first checked case-insensitively against its snapshot text, so Word's Find
    ''' only runs where the placeholder appeared when ndAnalyze ran. The snapshot is not updated by
    ''' replacements.
    ''' </summary>
    Public Sub ndReplaceEveryWhereSuperFast(lst As List(Of clsStoryRange), oldStr As String, newStr As String)
        For Each el In lst
            If el.ndText.ToLower.Contains(oldStr.ToLower) Then
                ndSearchAndReplaceInStory(el.ndRange, oldStr, newStr)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Replaces text within one story range, splitting on Word's 255-character limit for
    ''' Replacement.Text the same way fnReplace does.
    ''' </summary>
    Private Sub ndSearchAndReplaceInStory(ByVal rngStory As Word.Range, ByVal strSearch As String, ByVal strReplace As String)
        'http://stackoverflow.com/questions/2325471/replace-text-in-all-word-documents
        If strReplace.Length > 255 Then
            With rngStory.Find
                .ClearFormatting()
                .Replacement.ClearFormatting()
                .Text = strSearch
                .Replacement.Text = ""
                .Forward = True
                .Wrap = Word.WdFindWrap.wdFindContinue
            End With
            ' On a hit Execute redefines rngStory as the match; selecting it lets the Selection's
            ' text be overwritten, and the next Execute continues from there.
            While rngStory.Find.Execute()
                rngStory.Select()
                CType(Me._base, Word._Document).Application.Selection.Range.Text = strReplace
            End While
        Else
            With rngStory.Find
                .ClearFormatting()
                .Replacement.ClearFormatting()
                .Text = strSearch
                ' In this branch strReplace has at most 255 characters, so Mid returns the whole
                ' string.
                .Replacement.Text = Mid(strReplace, 1, 255)
                .Wrap = Word.WdFindWrap.wdFindContinue
                .Execute(Replace:=Word.WdReplace.wdReplaceAll)
            End With
        End If
    End Sub
#End Region

#Region "Sezioline"
    ''' <summary>
    ''' Replaces $intestazione_CODE$ and $pie_CODE$ placeholders with the primary header or footer
    ''' of the first section of CODE.doc in pathIntestazioniPie. For example, $pie_A1$ leads to
    ''' opening A1.doc. It first collects, for each CODE, the range holding the header placeholder
    ''' (el1) and the one holding the footer placeholder (el2); if several ranges hold the same
    ''' code, the last one scanned wins. For each code it copies from the template, selects the
    ''' placeholder with ndFind, and pastes over that selection.
    ''' </summary>
    Public Sub ndReplaceHeaderPie(lst As List(Of clsStoryRange), pathIntestazioniPie As String)
        'scorro tutto il documento alla ricerca di $intestazione_ -> $pie_
        Dim lstRangeWord As New Dictionary(Of String, ndGen.cls2(Of Word.Range))
        For Each el In lst
            ndFindString("$intestazione_", lstRangeWord, el, False)
            ndFindString("$pie_", lstRangeWord, el, True)
        Next

        'ora ho tutti i range in cui sostituire l'intestazione ed il piè pagina
        'apro il file corretto
        For Each kvp In lstRangeWord
            Dim fullName = Path.Combine(pathIntestazioniPie, kvp.Key & ".doc")
            ' The template is opened through this document's application and closed again once its
            ' header and footer have been pasted.
            Dim docTmp = ndWordApp.fnOpenDoc(fullName, True)

            'creo il nuovo documento e sostituire le intestazioni e i piè pagina
            If Not IsNothing(kvp.Value.el1) Then
                'copio il primo header
                ndWordApp.fnCopy(docTmp.ndBase.Sections.Item(1).Headers.Item(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).Range, "int")
                ndFind("$intestazione_" & kvp.Key & "$", kvp.Value.el1)
                ndWordApp.fnPaste(CType(ndWordApp.ndBase, Word.Application).Selection.Range, "int")
            End If
            If Not IsNothing(kvp.Value.el2) Then
                'copio il primo footer
                ndWordApp.fnCopy(docTmp.ndBase.Sections.Item(1).Footers.Item(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).Range, "pie")
                ndFind("$pie_" & kvp.Key & "$", kvp.Value.el2)
                ndWordApp.fnPaste(CType(ndWordApp.ndBase, Word.Application).Selection.Range, "pie")
            End If
            docTmp.fnClose()
        Next

        ' Brings this document back to the front after the templates were opened and closed, and
        ' shows it in print layout view.
        CType(Me.ndBase, Word._Document).Activate()
        CType(Me.ndBase, Word._Document).Application.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdPrintView
    End Sub
    ''' <summary>
    ''' Finds every occurrence of the prefix str in a snapshot text, case-sensitively, and takes the
    ''' code between the prefix and the next "$". For example, in "x $intestazione_A1$ y" the prefix
    ''' is found at 2, the closing "$" at 18, and Substring(16, 18-2-14) gives "A1". The next search
    ''' starts just after the prefix.
    ''' </summary>
    Private Sub ndFindString(str As String, lstRange As Dictionary(Of String, ndGen.cls2(Of Word.Range)), el As clsStoryRange, pie As Boolean)
        Dim ndx As Integer = el.ndText.IndexOf(str)
        While ndx >= 0
            Dim codice As String = ""
            Dim ndxFineCodice = el.ndText.IndexOf("$", ndx + 1)
            codice = el.ndText.Substring(ndx + str.Length, ndxFineCodice - ndx - str.Length)
            If Not lstRange.ContainsKey(codice) Then
                lstRange.Add(codice, New ndGen.cls2(Of Word.Range))
            End If
            If Not pie Then
                lstRange(codice).el1 = el.ndRange
            Else
                lstRange(codice).el2 = el.ndRange
            End If
            ndx = el.ndText.IndexOf(str, ndx + str.Length)
        End While
    End Sub
#End Region

    ''' <summary>
    ''' Extends the application selection down numRow-1 lines from where it stands and deletes the
    ''' result. For example, numRow 3 extends two lines, and numRow 1 deletes only the current
    ''' selection.
    ''' </summary>
    Public Sub fnDelete(numRow As Integer)
        CType(_wordApp.ndBase, Word.Application).Selection.MoveDown(Unit:=Word.WdUnits.wdLine, Count:=numRow - 1, Extend:=Word.WdMovementType.wdExtend)
        CType(_wordApp.ndBase, Word.Application).Selection.Delete()
    End Sub


#Region "Class of icapsulations"
    ''' <summary>
    ''' Pairs a range with its text as it was at construction; the text does not follow later edits
    ''' to the range.
    ''' </summary>
    Public Class clsStoryRange
        Public ndText As String
        Public ndRange As Word.Range

        Public Sub New(range As Word.Range)
            Me.ndText = range.Text
            Me.ndRange = range
        End Sub
    End Class
    ''' <summary>
    ''' lstDataRow maps a placeholder prefix to a data row, and lstFormat maps "Key_Column" to a
    ''' .NET format string that takes priority over the type rules.
    ''' </summary>
    Public Class clsReplacePar
        Public lstDataRow As New Dictionary(Of String, DataRow)(New ndGen.clsCaseInsensitiveEqualityComparer)
        Public lstFormat As New Dictionary(Of String, String)(New ndGen.clsCaseInsensitiveEqualityComparer)
    End Class
    Public Class clsMove
        Private _doc As clsWordDoc
#Region "Constructor"
        Public Sub New(doc As clsWordDoc)
            Me._doc = doc
        End Sub
#End Region

#Region "Metodi"
        ''' <summary>
        ''' Moves the application's selection down by the given number of lines, extending the
        ''' selection instead of moving it when blnExtendSelection is True.
        ''' </summary>
        Public Sub down(line As Integer, Optional blnExtendSelection As Boolean = False)
            DirectCast(_doc.ndWordApp.ndBase, Word.Application).Selection.MoveDown(Word.WdUnits.wdLine, line, IIf(blnExtendSelection = True, Word.WdMovementType.wdExtend, Word.WdMovementType.wdMove))
        End Sub
#End Region
    End Class
    Public Class clsWrite
        Private _doc As clsWordDoc
#Region "Constructor"
        Public Sub New(doc As clsWordDoc)
            Me._doc = doc
        End Sub
#End Region

#Region "Metodi"
        ''' <summary>
        ''' Overwrites the current selection with CRLF and then, by default, moves the selection
        ''' down one line.
        ''' </summary>
        Public Sub emptyLine(Optional blnMove As Boolean = True)
            DirectCast(_doc.ndWordApp.ndBase, Word.Application).Selection.Range.Text = vbCrLf
            If blnMove = True Then
                _doc.fnMove().down(1)
            End If
        End Sub
#End Region
    End Class
#End Region

End Class
End Namespace
