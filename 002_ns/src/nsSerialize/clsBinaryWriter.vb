' Writes values one after another into an in-memory stream, in the untagged layout that
' clsBinaryReader reads back, and ndDati returns the bytes. Typed overloads write single values.
' The ParamArray overload picks an encoding from each value's runtime type. The DataRow overload
' writes a null flag before each column and writes the value only when the column is not null.
Imports System.IO
Imports System.TimeSpan

Namespace nsSerialize
	''' <summary>
	''' Scrive in binario N byte, impacchettati
	''' </summary>
	Public Class clsBinaryWriter
		Private ms As MemoryStream
		Private bw As BinaryWriter

		Sub New()
			ms = New MemoryStream()
			bw = New BinaryWriter(ms)
		End Sub
		Sub fnScrivi(dr As System.Data.DataRow)
			For n As Integer = 0 To dr.Table.Columns.Count - 1
				' DBNull writes only the True flag; every other value writes False followed by its
				' encoding.
				If IsDBNull(dr(n)) Then
					bw.Write(True)
					Continue For
				End If
				bw.Write(False)

				Me.fnScrivi(dr(n))
			Next
		End Sub
		Sub fnScrivi(ParamArray valori() As Object)
			For Each o As Object In valori
				If TypeOf (o) Is Byte Then
					bw.Write(CByte(o))
				ElseIf TypeOf (o) Is Int16 Then
					bw.Write(CShort(o))
				ElseIf TypeOf (o) Is Int32 Then
					bw.Write(CInt(o))
				ElseIf TypeOf (o) Is Int64 Then
					bw.Write(CLng(o))
				ElseIf TypeOf (o) Is Boolean Then
					bw.Write(CBool(o))
				ElseIf TypeOf (o) Is Single Then
					bw.Write(CSng(o))
				ElseIf TypeOf (o) Is Double Then
					bw.Write(CDbl(o))
				ElseIf TypeOf (o) Is Decimal Then
					bw.Write(CDec(o))
				ElseIf TypeOf (o) Is String Then
					bw.Write(CStr(o))
				ElseIf TypeOf (o) Is Date Then
					Dim dt As Date = CDate(o)
					' Dates are stored as fixed-format text and never as ticks, which is the form
					' the reader parses.
					bw.Write(dt.ToString("yyyyMMdd HHmmssfff"))
				ElseIf TypeOf (o) Is TimeSpan Then
					Dim ts As TimeSpan = CType(o, TimeSpan)
					Dim str As String = ""

					' The day count and its dot appear only when Days > 0. For example, 90 minutes
					' becomes "013000000".
					If ts.Days > 0 Then
						str &= ts.Days & "."
					End If
					str &= ts.Hours.ToString("00")
					str &= ts.Minutes.ToString("00")
					str &= ts.Seconds.ToString("00")
					str &= ts.Milliseconds.ToString("000")
					bw.Write(str)
				ElseIf TypeOf (o) Is Byte() Then
					' An Int32 length prefix lets the reader know how many bytes to take.
					bw.Write(CType(o, Byte()).Length)
					bw.Write(CType(o, Byte()))
				Else
					Throw New Exception("Tipo " & o.GetType.Name & " non supportato dalla classe clsBinary")
				End If
			Next
		End Sub

		Sub fnScrivi(tByte As Byte)
			bw.Write(tByte)
		End Sub
		Sub fnScrivi(tInt16 As Int16)
			bw.Write(tInt16)
		End Sub
		Sub fnScrivi(tInt32 As Int32)
			bw.Write(tInt32)
		End Sub
		Sub fnScrivi(tInt64 As Int64)
			bw.Write(tInt64)
		End Sub
		Sub fnScrivi(tBoolean As Boolean)
			bw.Write(tBoolean)
		End Sub
		Sub fnScrivi(tSingle As Single)
			bw.Write(tSingle)
		End Sub
		Sub fnScrivi(tDouble As Double)
			bw.Write(tDouble)
		End Sub
		Sub fnScrivi(tDecimal As Decimal)
			bw.Write(tDecimal)
		End Sub
		Sub fnScrivi(tString As String)
			bw.Write(tString)
		End Sub
		Sub fnScrivi(arrByte As Byte())
			bw.Write(arrByte.Length)
			bw.Write(arrByte)
		End Sub
		''' <summary>
		''' No entry count is written, so a list must be the last item in the stream for
		''' fnLeggiLista to read it back.
		''' </summary>
		Sub fnScriviLista(lst As Dictionary(Of String, Byte()))
			For Each itm As KeyValuePair(Of String, Byte()) In lst
				bw.Write(itm.Key)
				bw.Write(itm.Value.Length)
				bw.Write(itm.Value)
			Next
		End Sub
		Function ndDati() As Byte()
			Return ms.ToArray
		End Function
	End Class
End Namespace
