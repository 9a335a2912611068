' Reads back, in the same order, the bytes that clsBinaryWriter produced, from an in-memory
' stream. No type tags are stored, so the caller must request exactly the types and the order that
' were written. fnLeggi(Object()) and fnLeggi(DataRow) both work from placeholders whose type
' picks the read. The DataRow form builds a default value of each column's type, reads it through
' the typed overloads and stores the result. fnLeggiLista consumes the stream from its current
' position to the end.
Imports System.IO
Imports ndGen

Namespace nsSerialize
	''' <summary>
	''' Legge una serie di byte
	''' </summary>
	Public Class clsBinaryReader
		Private ms As MemoryStream
		Private br As BinaryReader

		Sub New()
			ms = New MemoryStream()
			br = New BinaryReader(ms)
		End Sub

		Sub New(arrByte() As Byte)
			' With Nothing the stream is empty, so the first read throws EndOfStreamException.
			If IsNothing(arrByte) Then
				ms = New MemoryStream
			Else
				ms = New MemoryStream(arrByte)
			End If
			br = New BinaryReader(ms)
		End Sub
		Sub fnLeggi(dr As System.Data.DataRow)
			Dim objCamp As Object
			For n As Integer = 0 To dr.Table.Columns.Count - 1
				' Each column starts with a null flag. When it is True, no value bytes follow and
				' the next column's flag comes right after.
				Dim bNull As Boolean = br.ReadBoolean
				If bNull Then
					dr(n) = DBNull.Value
					Continue For
				End If

				' Only the type of each placeholder matters: it decides which fnLeggi overload
				' reads the value. A column type not listed here throws.
				If dr.Table.Columns(n).DataType Is GetType(Byte) Then
					Dim tByte As Byte
					objCamp = tByte
				ElseIf dr.Table.Columns(n).DataType Is GetType(Int16) Then
					Dim tInt16 As Int16
					objCamp = tInt16
				ElseIf dr.Table.Columns(n).DataType Is GetType(Int32) Then
					Dim tInt32 As Int32
					objCamp = tInt32
				ElseIf dr.Table.Columns(n).DataType Is GetType(Int64) Then
					Dim tInt64 As Int64
					objCamp = tInt64
				ElseIf dr.Table.Columns(n).DataType Is GetType(Boolean) Then
					Dim tBoolean As Boolean
					objCamp = tBoolean
				ElseIf dr.Table.Columns(n).DataType Is GetType(Single) Then
					Dim tSingle As Single
					objCamp = tSingle
				ElseIf dr.Table.Columns(n).DataType Is GetType(Double) Then
					Dim tDouble As Double
					objCamp = tDouble
				ElseIf dr.Table.Columns(n).DataType Is GetType(Decimal) Then
					Dim tDecimal As Decimal
					objCamp = tDecimal
				ElseIf dr.Table.Columns(n).DataType Is GetType(String) Then
					objCamp = New String("")
				ElseIf dr.Table.Columns(n).DataType Is GetType(Byte()) Then
					objCamp = New Byte() {}
				ElseIf dr.Table.Columns(n).DataType Is GetType(Date) Then
					Dim tDate As Date
					objCamp = tDate
				ElseIf dr.Table.Columns(n).DataType Is GetType(TimeSpan) Then
					Dim tTimeSpan As TimeSpan
					objCamp = tTimeSpan
				Else
					Throw New Exception("Tipo " & dr.Table.Columns(n).DataType.FullName & " non gestito")
				End If
				Me.fnLeggi(objCamp)
				dr(n) = objCamp
			Next
		End Sub
		''' <summary>
		''' Each element's current value is replaced by what is read. For example, {0I, ""} reads an
		''' Int32 and then a length-prefixed string.
		''' </summary>
		Sub fnLeggi(campi() As Object)
			For n As Integer = 0 To campi.Length - 1
				If TypeOf (campi(n)) Is Byte Then
					campi(n) = br.ReadByte
				ElseIf TypeOf (campi(n)) Is Int16 Then
					campi(n) = br.ReadInt16
				ElseIf TypeOf (campi(n)) Is Int32 Then
					campi(n) = br.ReadInt32
				ElseIf TypeOf (campi(n)) Is Int64 Then
					campi(n) = br.ReadInt64
				ElseIf TypeOf (campi(n)) Is Boolean Then
					campi(n) = br.ReadBoolean
				ElseIf TypeOf (campi(n)) Is Single Then
					campi(n) = br.ReadSingle
				ElseIf TypeOf (campi(n)) Is Double Then
					campi(n) = br.ReadDouble
				ElseIf TypeOf (campi(n)) Is Decimal Then
					campi(n) = br.ReadDecimal
				ElseIf TypeOf (campi(n)) Is String Then
					campi(n) = br.ReadString
				ElseIf TypeOf (campi(n)) Is Byte() Then
					' Byte arrays carry an Int32 length prefix written before their bytes.
					Dim nLen As Integer = br.ReadInt32
					campi(n) = br.ReadBytes(nLen)
				Else
					Throw New Exception("Tipo " & campi(n).GetType.Name & " non supportato dalla classe clsBinary")
				End If
			Next
		End Sub

		Sub fnLeggi(ByRef tByte As Byte)
			tByte = br.ReadByte
		End Sub
		Sub fnLeggi(ByRef tInt16 As Int16)
			tInt16 = br.ReadInt16
		End Sub
		Sub fnLeggi(ByRef tInt32 As Int32)
			tInt32 = br.ReadInt32
		End Sub
		Sub fnLeggi(ByRef tInt64 As Int64)
			tInt64 = br.ReadInt64
		End Sub
		Sub fnLeggi(ByRef tBoolean As Boolean)
			tBoolean = br.ReadBoolean
		End Sub
		Sub fnLeggi(ByRef tSingle As Single)
			tSingle = br.ReadSingle
		End Sub
		Sub fnLeggi(ByRef tDouble As Double)
			tDouble = br.ReadDouble
		End Sub
		Sub fnLeggi(ByRef tdecimal As Decimal)
			tdecimal = br.ReadDecimal
		End Sub
		Sub fnLeggi(ByRef tString As String)
			tString = br.ReadString
		End Sub
		Sub fnLeggi(ByRef tDate As Date)
			Dim strDate As String

			strDate = br.ReadString
			' This exact text format is what the writer produces. Any other layout makes
			' ParseExact throw FormatException.
			tDate = DateTime.ParseExact(strDate, "yyyyMMdd HHmmssfff", Nothing)
		End Sub
		Sub fnLeggi(ByRef tTimeSpan As TimeSpan)
			' The writer's text: the days and a dot only when there are days, then hours, minutes,
			' seconds and milliseconds ("1.020304005", "020000000").
			tTimeSpan = TimeSpan.ParseExact(br.ReadString, {"hhmmssfff", "d\.hhmmssfff"}, Nothing)
		End Sub
		Sub fnLeggi(ByRef arrByte() As Byte)
			Dim nLen As Int32 = br.ReadInt32
			arrByte = br.ReadBytes(nLen)
		End Sub
		''' <summary>
		''' Keys are compared through clsCaseInsensitiveEqualityComparer. If that comparer treats
		''' two keys as equal, Add throws.
		''' </summary>
		Function fnLeggiLista() As Dictionary(Of String, Byte())
			Dim lst As Dictionary(Of String, Byte())
			lst = New Dictionary(Of String, Byte())(New clsCaseInsensitiveEqualityComparer)

			Dim key As String
			Dim arrByte() As Byte

			' Entries are stored one after another with no count ahead of them, so reading stops
			' only at the end of the stream.
			While br.BaseStream.Position < br.BaseStream.Length
				key = br.ReadString
				arrByte = br.ReadBytes(br.ReadInt32)
				lst.Add(key, arrByte)
			End While
			Return lst
		End Function
		''' <summary>
		''' ToArray copies the whole buffer whatever the current position is.
		''' </summary>
		Function ndDati() As Byte()
			Return ms.ToArray
		End Function
	End Class
End Namespace
