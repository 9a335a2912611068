' Wraps a Word interop table, its rows and its cells, each wrapper holding the interop object and
' its parent wrapper, so a cell leads back to its row, table and document. Row and cell wrappers
' are built anew on every access and are never cached. Several methods work through the
' application's Selection rather than through ranges, so they move the user's cursor as a side
' effect. fnDuplicateRow also goes through the clipboard and overwrites its contents.
Imports System.Reflection.Missing

Namespace nsOffice
	Public Class clsWordTable
		Private _base As Word.Table
		Private _wordDoc As clsWordDoc

		'
		' Tabella vuota (appena/aggiunta)
		'
		Sub New(doc As clsWordDoc, table As Word.Table)
			_base = table
			_wordDoc = doc
		End Sub

		Public ReadOnly Property ndBase() As Word.Table
			Get
				Return _base
			End Get
		End Property
		Public ReadOnly Property ndWordDoc As clsWordDoc
			Get
				Return _wordDoc
			End Get
		End Property

		Public Function fnAddRow() As clsWordTableRow
			' Appends at the end of the table; Word row indexes start at 1.
			Return New clsWordTableRow(Me, ndBase.Rows.Add)
		End Function
		Public Function fnAddRow(beforeRow As Integer) As clsWordTableRow
			' The new row is inserted above row beforeRow, which shifts that row and every row
			' after it down by one.
			Return New clsWordTableRow(Me, ndBase.Rows.Add(ndBase.Rows(beforeRow)))
		End Function

		Sub fnCopy(key As String)
			_wordDoc.ndWordApp.fnCopy(_base.Range, key)
		End Sub

		''' <summary>
		''' Moves the cursor below the table, skipping one more line if it lands on text, then keeps
		''' stepping down while the cursor is still inside a table, so the next table starts outside
		''' this one.
		''' </summary>
		Sub fnPrepareForNextTable()
			_base.Select()
			_wordDoc.fnMove.down(1, False)

			If Not (IsNothing(_wordDoc.ndBase.Application.Selection.Range.Text)) AndAlso _wordDoc.ndBase.Application.Selection.Range.Text.Length > 0 Then
				_wordDoc.fnMove.down(1, False)
			End If

			_wordDoc.fnWrite.emptyLine(True)
			While _wordDoc.ndBase.Application.Selection.Tables.Count = 1
				_wordDoc.fnMove.down(1, False)
			End While
		End Sub

		''' <summary>
		''' Copies row nRigaDaDupl, inserts nVolte empty rows below it, selects them from the first
		''' cell to the last cell and pastes. For example, row 2 duplicated 3 times fills rows 3 to
		''' 5, the selection ends at cell(5, Columns.Count), and row 5 is returned.
		''' </summary>
		Function fnDuplicateRow(nRigaDaDupl As Integer, nVolte As Integer) As clsWordTableRow
			'ritorna l'ultima riga duplicaata
			Dim rModel As Word.Row = ndBase.Rows.Item(nRigaDaDupl)
			rModel.Select()

			ndBase.Application.Selection.Copy()

			ndBase.Application.Selection.InsertRowsBelow(nVolte)

			ndBase.Cell(nRigaDaDupl + 1, 1).Select()
			' Adding 1 back on the next lines gives the last column index; this relies on every
			' new row having Columns.Count cells.
			Dim nCols As Integer = ndBase.Columns.Count - 1
			Dim nVOlteMeno1 = nVolte - 1

			_wordDoc.ndBase.Application.Selection.End = ndBase.Cell(nRigaDaDupl + 1 + nVOlteMeno1, 1 + nCols).Range.End
			ndBase.Application.Selection.Paste()

			Return Me.ndRow(nRigaDaDupl + nVolte)
		End Function

		Function fnSelectRow(nRiga As Integer) As clsWordTableRow
			Dim rModel As Word.Row = ndBase.Rows.Item(nRiga)
			rModel.Select()
			Return New clsWordTableRow(Me, rModel)
		End Function

		''' <summary>
		''' Default property, so table(n) returns a new wrapper for row n, counting from 1.
		''' </summary>
		Default Public ReadOnly Property ndRow(n As Integer) As clsWordTableRow
			Get
				Return New clsWordTableRow(Me, ndBase.Rows(n))
			End Get
		End Property

		Public ReadOnly Property ndRowsCount As Integer
			Get
				Return ndBase.Rows.Count
			End Get
		End Property
	End Class

	Public Class clsWordTableRow
		Private _base As Word.Row
		Private _wordTable As clsWordTable

		Sub New(table As clsWordTable, row As Word.Row)
			_base = row
			_wordTable = table
		End Sub
		Public ReadOnly Property ndBase() As Word.Row
			Get
				Return _base
			End Get
		End Property

		Public ReadOnly Property ndWordTable As clsWordTable
			Get
				Return _wordTable
			End Get
		End Property

		Default Public ReadOnly Property ndCell(n As Integer) As clsWordTableCell
			Get
				Return New clsWordTableCell(Me, ndBase.Cells.Item(n))
			End Get
		End Property

		Sub fnDelete()
			ndBase.Delete()
		End Sub

		Sub fnSelect()
			ndBase.Select()
		End Sub

		Sub fnInsertBreakBefore(type As Word.WdBreakType)
			ndBase.Select()
			ndBase.Application.Selection.InsertBreak(type)
		End Sub

		Property ndHeight As Single
			Get
				Return _base.Height
			End Get
			Set(value As Single)
				_base.Height = value
			End Set
		End Property
	End Class

	Public Class clsWordTableCell
		Private _base As Word.Cell
		Private _wordTableRow As clsWordTableRow

		Sub New(row As clsWordTableRow, cell As Word.Cell)
			_base = cell
			_wordTableRow = row
		End Sub

		Public ReadOnly Property ndBase() As Word.Cell
			Get
				Return _base
			End Get
		End Property

		Public ReadOnly Property ndWordTableRow As clsWordTableRow
			Get
				Return _wordTableRow
			End Get
		End Property

		Public Property ndText As String
			Get
				Return ndBase.Range.Text
			End Get
			Set(value As String)
				ndBase.Range.Text = value
			End Set
		End Property
	End Class
End Namespace
