Imports Microsoft
Imports Microsoft.Office.Interop

Namespace nsOffice
Public Class clsExcelWorkbook
    Private _base As Excel.Workbook
    Private _ExcelApp As clsExcelApp
    ''' <summary>
    ''' Selects which Range property receives the array in fnPasteArray.
    ''' </summary>
    Public Enum enPasteArrayType
        formula
        formulaLocal
        value
        ''' <summary>
        ''' The values, into cells that keep the template's formatting.
        ''' </summary>
        keepStyle
    End Enum

    Public Sub New(ExcelApp As clsExcelApp, workbook As Excel.Workbook)
        _base = workbook
        _ExcelApp = ExcelApp
    End Sub

#Region "Proprietà"
    Public ReadOnly Property ndBase As Excel.Workbook
        Get
            Return _base
        End Get
    End Property
    Public ReadOnly Property ndExcelApp As clsExcelApp
        Get
            Return _ExcelApp
        End Get
    End Property

    Public ReadOnly Property ndFullName As String
        Get
            Return _base.FullName
        End Get
    End Property

    Public Property ndVisibleApp As Boolean
        Get
            Return ndExcelApp.ndVisible
        End Get
        Set(value As Boolean)
            ndExcelApp.ndVisible = value
        End Set
    End Property

    Public Property ndSaved As Boolean
        Get
            Return _base.Saved
        End Get
        Set(value As Boolean)
            _base.Saved = value
        End Set
    End Property
#End Region

#Region "Metodi"
    Public Sub fnSave()
        _base.Save()
    End Sub

    Public Sub fnClose()
        _base.Close()
    End Sub

    Public Sub fnPrintPreview()
        _base.PrintPreview()
    End Sub

    ''' <summary>
    ''' Converts a 1-based column number to letters. For example, 28 gives "AB": 27 \ 26 = 1 gives
    ''' "A" and 27 Mod 26 = 1 gives "B". At most two letters are produced, up to column 702, "ZZ".
    ''' </summary>
    Public Function getColumnLetter(colNumber As Integer) As String
        Dim firstChar As String
        If colNumber > 26 Then
            firstChar = Chr((colNumber - 1) \ 26 + Asc("A") - 1)
            Dim secondChar As String = Chr((colNumber - 1) Mod 26 + Asc("A"))
            Return firstChar & secondChar
        End If
        Return Chr(colNumber + Asc("A") - 1)
    End Function

    Public Overloads Property ndCell(cellName As String) As Object
        Get
            ' This always reads and writes the active sheet.
            Return _base.ActiveSheet.Range(cellName).Value
        End Get
        Set(valore As Object)
            _base.ActiveSheet.Range(cellName).Value = valore
        End Set
    End Property

    Public Overloads Property ndCell(row As Integer, col As Integer) As Object
        Get
            ' row and col are 1-based, as in Excel.
            Return _base.ActiveSheet.Cells.Item(row, col).value
        End Get
        Set(valore As Object)
            _base.ActiveSheet.Cells.Item(row, col).value = valore
        End Set
    End Property

    Public Sub fnPasteArray(dt As DataTable, row As Integer, col As Integer, pasteArrayType As enPasteArrayType, Optional autoFit As Boolean = True)
        Dim arr As Object(,) = New Object(dt.Rows.Count - 1, dt.Columns.Count - 1) {}
        For c = 0 To dt.Columns.Count - 1
            For r = 0 To dt.Rows.Count - 1
                ' A leading apostrophe makes Excel keep string values as text instead of
                ' converting them to numbers or dates.
                If dt.Columns(c).DataType Is GetType(String) Then
                    arr(r, c) = "'" & dt.Rows(r)(c)
                Else
                    arr(r, c) = dt.Rows(r)(c)
                End If
            Next
        Next
        fnPasteArray(arr, row, col, pasteArrayType, autoFit)
    End Sub

    Public Sub fnPasteArray(arr As Array, row As Integer, col As Integer, pasteArrayType As enPasteArrayType, Optional autoFit As Boolean = True)
        ' A one-dimensional array is pasted as a single column of numRows rows.
        Dim numRows As Integer = arr.GetLength(0), numCols As Integer
        If arr.Rank = 1 Then
            numCols = 1
            Dim col2D As Object(,) = New Object(numRows - 1, 0) {}
            For i = 0 To numRows - 1
                col2D(i, 0) = arr.GetValue(arr.GetLowerBound(0) + i)
            Next
            arr = col2D
        Else
            numCols = arr.GetLength(1)
        End If
        ' The range exactly matches the array size. For example, 3 rows by 2 columns at row 5,
        ' column 2 gives "B5:C7".
        Dim rng As String = String.Format("{0}:{1}", getColumnLetter(col) & row, getColumnLetter(col + numCols - 1) & (row + numRows - 1))
        Select Case pasteArrayType
            Case enPasteArrayType.formula
                _base.ActiveSheet.Range(rng).Formula = arr
            Case enPasteArrayType.formulaLocal
                _base.ActiveSheet.Range(rng).FormulaLocal = arr
            Case enPasteArrayType.value, enPasteArrayType.keepStyle
                _base.ActiveSheet.Range(rng).Value = arr
        End Select
        ' AutoFit resizes every column of the active sheet, not only the pasted ones.
        If autoFit Then _base.ActiveSheet.Columns.AutoFit
    End Sub

    ''' <summary>
    ''' Copia interamente un insieme di righe adiacenti e lo riproduce tante volte quante definito con "nRipetizioni".
    ''' </summary>
    ''' <param name="rigaOrigine">Numero della riga da cui inizia il blocco da copiare</param>
    ''' <param name="rigaDestinazione">Numero di riga da dove parte l'inserimento del blocco copiato</param>
    ''' <param name="nRighe">Numero di righe che compongono il blocco da copiare</param>
    ''' <param name="nRipetizioni">Numero di volte che deve essere copiato il blocco</param>
    Public Sub ndCopyRows(rigaOrigine As Integer, rigaDestinazione As Integer, nRighe As Integer, nRipetizioni As Integer)
        Dim objWS As Excel.Worksheet = _base.ActiveSheet
        ' For example, rigaOrigine 2 with nRighe 3 selects rows "2:4".
        objWS.Rows(rigaOrigine & ":" & rigaOrigine + nRighe - 1).Select()
        _ExcelApp.ndBase.Selection.Copy()
        ' Inserting the copied block into a selection nRipetizioni times its height repeats it.
        ' For example, 3 rows times 2 at row 10 gives "10:15". Existing rows shift down.
        objWS.Rows(rigaDestinazione & ":" & rigaDestinazione + nRighe * nRipetizioni - 1).Select()
        Dim Shift As Excel.XlInsertShiftDirection = Excel.XlInsertShiftDirection.xlShiftDown
        _ExcelApp.ndBase.Selection.Insert(Shift)
    End Sub

    ''' <summary>
    ''' Copia interamente un insieme di colonne adiacenti e lo riproduce tante volte quante definito con "nRipetizioni".
    ''' </summary>
    ''' <param name="colOrigine">Numero della colonna da cui inizia il blocco da copiare</param>
    ''' <param name="colDestinazione">Numero di colonna da dove parte l'inserimento del blocco copiato</param>
    ''' <param name="nColonne">Numero di colonne che compongono il blocco da copiare</param>
    ''' <param name="nRipetizioni">Numero di volte che deve essere copiato il blocco</param>
    Public Sub ndCopyColumns(colOrigine As Integer, colDestinazione As Integer, nColonne As Integer, nRipetizioni As Integer, insert As Boolean)
        Dim objWS As Excel.Worksheet = _base.ActiveSheet
        Dim Shift As Excel.XlInsertShiftDirection = Excel.XlInsertShiftDirection.xlShiftToRight
        Dim str As String = String.Format("{0}:{1}", getColumnLetter(colOrigine), getColumnLetter(colOrigine + nColonne - 1))
        ' The copied columns stay on the clipboard until the Insert below uses them.
        objWS.Columns.Item(str).Copy()
        Dim maxColumns As Integer = objWS.UsedRange.Columns.Count
        ' For example, colDestinazione 5, nColonne 2 and nRipetizioni 3 give "E:J". Existing
        ' columns shift right.
        str = String.Format("{0}:{1}", getColumnLetter(colDestinazione), getColumnLetter(colDestinazione + nRipetizioni * nColonne - 1))
        objWS.Columns(str).Insert(Shift)
    End Sub

#End Region

End Class
End Namespace
