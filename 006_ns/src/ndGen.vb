Imports System.Text
Imports System.Web

Public Module ndGen

    <Serializable()> _
    Public Class clsCaseInsensitiveEqualityComparer
        Implements IEqualityComparer(Of String)

        Public Overloads Function Equals(ByVal x As String, ByVal y As String) As Boolean _
            Implements IEqualityComparer(Of String).Equals
            ' Keys are equal when they match ignoring case, using ordinal comparison with no
            ' culture rules.
            Return x.Equals(y, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Overloads Function GetHashCode(ByVal obj As String) As Integer _
            Implements IEqualityComparer(Of String).GetHashCode
            ' The hash must agree with Equals: keys that are equal ignoring case must give the
            ' same value.
            Return StringComparer.OrdinalIgnoreCase.GetHashCode(obj)
        End Function
    End Class


    ''' <summary>
    ''' Classe da utilizzare per la lettura dei dati in binario.
    ''' </summary>
    ''' <remarks>La classe richiede che i dati abbiano una certa posizione con particolari tipi di dati. Il metodo ndRead() riceve dei dati ed assegna il valore letto col metodo corrispondente</remarks>
    Public Class clsBinaryReader

        Private _ms As System.IO.MemoryStream
        Private _br As System.IO.BinaryReader

        ''' <summary>
        ''' Crea un nuovo binaryReader
        ''' </summary>
        Public Sub New()
            _ms = New System.IO.MemoryStream
            _br = New System.IO.BinaryReader(_ms)
        End Sub
        Public Sub New(ByVal arrByte() As Byte)

            ' Nothing gives an empty stream. ndReadList then returns an empty list, and any other
            ' read throws at end of stream.
            If IsNothing(arrByte) Then
                _ms = New System.IO.MemoryStream
            Else
                _ms = New System.IO.MemoryStream(arrByte)
            End If

            _br = New System.IO.BinaryReader(_ms)

        End Sub

        ''' <summary>
        ''' Legge il prossimo dato coerente col tipo del campo e lo assegna al corrispondente campo della riga
        ''' </summary>
        ''' <param name="dr">La riga in cui assegnare i dati letti</param>
        Public Sub ndRead(ByVal dr As DataRow)
            Dim intIsDBNull As Boolean
            Dim objCampo As Object

            ' Each column is stored as a Boolean flag, True meaning DBNull, and the value follows
            ' only when the flag is False. Columns are read in table order, so this table must
            ' have the same columns, types and order as the one that was written.
            For i As Integer = 0 To dr.Table.Columns.Count - 1

                ' Controllo se il dato è null
                intIsDBNull = _br.ReadBoolean
                If intIsDBNull Then
                    dr(i) = DBNull.Value
                Else

                    ' Carica il corretto oggetto per controllare il tipo
                    If dr.Table.Columns(i).DataType Is GetType(System.Byte) Then
                        Dim tByte As Byte
                        objCampo = tByte
                    ElseIf dr.Table.Columns(i).DataType Is GetType(System.Int16) Then
                        Dim tInt16 As Short
                        objCampo = tInt16
                    ElseIf dr.Table.Columns(i).DataType Is GetType(System.Int32) Then
                        Dim tInt32 As Integer
                        objCampo = tInt32
                    ElseIf dr.Table.Columns(i).DataType Is GetType(System.Int64) Then
                        Dim tInt64 As Long
                        objCampo = tInt64
                    ElseIf dr.Table.Columns(i).DataType Is GetType(System.Boolean) Then
                        Dim tBoolean As Boolean
                        objCampo = tBoolean
                    ElseIf dr.Table.Columns(i).DataType Is GetType(System.Single) Then
                        Dim tSingle As Single
                        objCampo = tSingle
                    ElseIf dr.Table.Columns(i).DataType Is GetType(System.Double) Then
                        Dim tDouble As Double
                        objCampo = tDouble
                    ElseIf dr.Table.Columns(i).DataType Is GetType(System.Decimal) Then
                        Dim tDecimal As Decimal
                        objCampo = tDecimal
                    ElseIf dr.Table.Columns(i).DataType Is GetType(System.String) Then
                        objCampo = New String("")
                    ElseIf dr.Table.Columns(i).DataType Is GetType(System.Byte()) Then
                        objCampo = New Byte() {}
                    ElseIf dr.Table.Columns(i).DataType Is GetType(System.DateTime) Then
                        ' Dates are stored as text by the writer, so they are read as a string.
                        objCampo = New String("")
                    Else
                        ' Any other column type stops the read with an exception. Earlier columns
                        ' of the row are already assigned and the stream is left partly consumed.
                        Throw New Exception("Tipo " & dr.Table.Columns(i).DataType.FullName & " non gestito")
                    End If

                    ' Legge il dato e assegna al corrispondente campo della riga
                    ndRead(objCampo)
                    If dr.Table.Columns(i).DataType Is GetType(System.DateTime) Then objCampo = CDate(objCampo)
                    dr(i) = objCampo

                End If

            Next
        End Sub

        ''' <summary>
        ''' Legge i prossimi byte e assegna un valore coerente col tipo di ogni campo all'array
        ''' </summary>
        ''' <param name="campi">Array del tipo di oggetti che si vuole ottenere</param>
        Public Sub ndRead(ByVal campi() As Object)
            Dim intLen As Integer

            ' Each element must already hold a value of the wanted type. It is replaced in place,
            ' so the caller's array carries the results.
            For i As Integer = 0 To campi.Length - 1
                If TypeOf campi(i) Is Byte Then
                    campi(i) = _br.ReadByte
                ElseIf TypeOf campi(i) Is Int16 Then
                    campi(i) = _br.ReadInt16
                ElseIf TypeOf campi(i) Is Int32 Then
                    campi(i) = _br.ReadInt32
                ElseIf TypeOf campi(i) Is Int64 Then
                    campi(i) = _br.ReadInt64
                ElseIf TypeOf campi(i) Is Boolean Then
                    campi(i) = _br.ReadBoolean
                ElseIf TypeOf campi(i) Is Single Then
                    campi(i) = _br.ReadSingle
                ElseIf TypeOf campi(i) Is Double Then
                    campi(i) = _br.ReadDouble
                ElseIf TypeOf campi(i) Is Decimal Then
                    campi(i) = _br.ReadDecimal
                ElseIf TypeOf campi(i) Is String Then
                    campi(i) = _br.ReadString
                ElseIf TypeOf campi(i) Is Byte() Then
                    ' A byte array is stored as an Int32 length followed by the bytes, so {7, 8,
                    ' 9} takes 4 + 3 = 7 bytes. ReadBytes returns a shorter array if the stream
                    ' ends first.
                    intLen = _br.ReadInt32()
                    campi(i) = _br.ReadBytes(intLen)
                Else
                    Throw New Exception("Tipo " & campi(i).GetType.Name & " non supportato dalla classe clsBinary")
                End If
            Next i
        End Sub

        ''' <summary>
        ''' Legge i prossimi 1 byte e assegna il valore alla variabile
        ''' </summary>
        ''' <param name="tByte">Byte da leggere</param>
        Public Sub ndRead(ByRef tByte As Byte)
            tByte = _br.ReadByte
        End Sub

        ''' <summary>
        ''' Legge i prossimi 2 byte e assegna il valore alla variabile
        ''' </summary>
        ''' <param name="tInt16">Int16 da leggere</param>
        Public Sub ndRead(ByRef tInt16 As Int16)
            tInt16 = _br.ReadInt16
        End Sub

        ''' <summary>
        ''' Legge i prossimi 4 byte e assegna il valore alla variabile
        ''' </summary>
        ''' <param name="tInt32">Int32 da leggere</param>
        Public Sub ndRead(ByRef tInt32 As Int32)
            tInt32 = _br.ReadInt32
        End Sub

        ''' <summary>
        ''' Legge i prossimi 8 byte e assegna il valore alla variabile
        ''' </summary>
        ''' <param name="tInt64">Int64 da leggere</param>
        Public Sub ndRead(ByRef tInt64 As Int64)
            tInt64 = _br.ReadInt64
        End Sub

        ''' <summary>
        ''' Legge il prossimo byte e assegna il valore alla variabile
        ''' </summary>
        ''' <param name="tBoolean">Boolean da leggere</param>
        Public Sub ndRead(ByRef tBoolean As Boolean)
            tBoolean = _br.ReadBoolean
        End Sub

        ''' <summary>
        ''' Legge i prossimi 4 byte e assegna il valore alla variabile
        ''' </summary>
        ''' <param name="tSingle">Single da leggere</param>
        Public Sub ndRead(ByRef tSingle As Single)
            tSingle = _br.ReadSingle
        End Sub

        ''' <summary>
        ''' Legge i prossimi 8 byte e assegna il valore alla variabile
        ''' </summary>
        ''' <param name="tDouble">Double da leggere</param>
        Public Sub ndRead(ByRef tDouble As Double)
            tDouble = _br.ReadDouble
        End Sub

        ''' <summary>
        ''' Legge i prossimi 16 byte e assegna il valore alla variabile
        ''' </summary>
        ''' <param name="tdecimal">Decimal da leggere</param>
        Public Sub ndRead(ByRef tdecimal As Decimal)
            tdecimal = _br.ReadDecimal
        End Sub

        ''' <summary>
        ''' Legge i prossimi byte a costituire la stringa e assegna il valore alla variabile
        ''' </summary>
        ''' <param name="tString">Stringa da leggere</param>
        Public Sub ndRead(ByRef tString As String)
            ' Strings use the BinaryWriter length prefix, a 7-bit encoded count followed by UTF-8
            ' bytes, so "abc" takes 1 + 3 = 4 bytes.
            tString = _br.ReadString
        End Sub

        ''' <summary>
        ''' Legge i prossimi byte a costituire l'array di byte e assegna il valore alla variabile
        ''' </summary>
        ''' <param name="arrByte">Array di byte da leggere</param>
        Public Sub ndRead(ByRef arrByte() As Byte)
            Dim intLen As Int32

            intLen = _br.ReadInt32
            arrByte = _br.ReadBytes(intLen)
        End Sub

        ''' <summary>
        ''' Legge una lista precedentemente scritta con ndWriteList
        ''' </summary>
        Public Function ndReadList() As Dictionary(Of String, Byte())
            Dim lstReturn As Dictionary(Of String, Byte())
            Dim strKey As String
            Dim arrData As Byte()

            lstReturn = New Dictionary(Of String, Byte())(New clsCaseInsensitiveEqualityComparer())

            ' Entries are read until the end of the stream, so a list must be the last thing in
            ' the buffer. Anything written after it would be read as more entries.
            Do While _br.BaseStream.Position < _br.BaseStream.Length

                strKey = _br.ReadString()
                arrData = _br.ReadBytes(_br.ReadInt32())
                ' Keys that differ only in case collide here, so a source dictionary holding both
                ' "Key" and "key" makes Add throw.
                lstReturn.Add(strKey, arrData)
            Loop

            Return lstReturn
        End Function

        ''' <summary>
        ''' Restituisce il risultato della lettura
        ''' </summary>
        Public Function ndData() As Byte()
            ' ToArray returns the whole buffer, however much of it has been read so far.
            Return _ms.ToArray
        End Function

    End Class

    ''' <summary>
    ''' Classe da utilizzare per la scrittura dei dati in binario.
    ''' </summary>
    ''' <remarks>Questa classe serve per memorizzare i dati in formato binario.</remarks>
    Public Class clsBinaryWriter

        Private _ms As System.IO.MemoryStream
        Private _bw As System.IO.BinaryWriter

        ''' <summary>
        ''' Crea la nuova classe binaryWriter
        ''' </summary>
        Public Sub New()
            _ms = New System.IO.MemoryStream
            _bw = New System.IO.BinaryWriter(_ms)
        End Sub

        ''' <summary>
        ''' Scrive sullo stream i valori della riga, indicando l'eventuale nullita' dei valori
        ''' </summary>
        ''' <param name="dr">Riga come sorgente delle informazioni</param>
        Public Sub ndWrite(ByVal dr As DataRow)

            For i As Integer = 0 To dr.Table.Columns.Count - 1
                ' The flag must be written before the value and use True for DBNull, because
                ' clsBinaryReader.ndRead(DataRow) expects exactly this layout.
                If IsDBNull(dr.Item(i)) Then
                    'Write IsNull
                    _bw.Write(True)
                Else
                    ' Scrive il flag di notNull
                    _bw.Write(False)
                    ' Scrive sullo stream	
                    ndWrite(New Object() {dr.Item(i)})
                End If
            Next i
        End Sub

        ''' <summary>
        ''' Scrive sullo stream la sequenza di valori tipizzati
        ''' </summary>
        ''' <param name="valori">Sequenza da scrivere</param>
        Public Sub ndWrite(ByVal valori() As Object)
            Dim o As Object

            For Each o In valori
                If TypeOf o Is Byte Then
                    _bw.Write(DirectCast(o, Byte))
                ElseIf TypeOf o Is Int16 Then
                    _bw.Write(DirectCast(o, Int16))
                ElseIf TypeOf o Is Int32 Then
                    _bw.Write(DirectCast(o, Int32))
                ElseIf TypeOf o Is Int64 Then
                    _bw.Write(DirectCast(o, Int64))
                ElseIf TypeOf o Is Boolean Then
                    _bw.Write(DirectCast(o, Boolean))
                ElseIf TypeOf o Is Single Then
                    _bw.Write(DirectCast(o, Single))
                ElseIf TypeOf o Is Double Then
                    _bw.Write(DirectCast(o, Double))
                ElseIf TypeOf o Is Decimal Then
                    _bw.Write(DirectCast(o, Decimal))
                ElseIf TypeOf o Is String Then
                    _bw.Write(DirectCast(o, String))
                ElseIf TypeOf o Is Date Then
                    ' Dates are stored as text produced by CStr, so the bytes depend on the
                    ' current culture settings. Reading a date back means reading a string.
                    _bw.Write(CStr(DirectCast(o, Date)))
                ElseIf TypeOf o Is Byte() Then
                    ' The Int32 length goes first so the reader knows how many bytes to take. The
                    ' layout is the same as ndWrite(Byte()).
                    _bw.Write(DirectCast(o, Byte()).Length)
                    _bw.Write(DirectCast(o, Byte()))
                Else
                    Throw New Exception("Tipo " & o.GetType.Name & " non supportato dalla classe clsBinary")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Scrive sullo stream 1 byte
        ''' </summary>
        ''' <param name="tByte">Byte da scrivere</param>
        Public Sub ndWrite(ByVal tByte As Byte)
            _bw.Write(tByte)
        End Sub

        ''' <summary>
        ''' Scrive sullo stream 2 byte
        ''' </summary>
        ''' <param name="tInt16">Int16 da scrivere</param>
        Public Sub ndWrite(ByVal tInt16 As Int16)
            _bw.Write(tInt16)
        End Sub

        ''' <summary>
        ''' Scrive sullo stream 4 byte
        ''' </summary>
        ''' <param name="tInt32">Int32 da scrivere</param>
        Public Sub ndWrite(ByVal tInt32 As Int32)
            _bw.Write(tInt32)
        End Sub

        ''' <summary>
        ''' Scrive sullo stream 8 byte
        ''' </summary>
        ''' <param name="tInt64">Int64 da scrivere</param>
        Public Sub ndWrite(ByVal tInt64 As Int64)
            _bw.Write(tInt64)
        End Sub

        ''' <summary>
        ''' Scrive sullo stream 1 byte
        ''' </summary>
        ''' <param name="tBoolean">Boolean da scrivere</param>
        Public Sub ndWrite(ByVal tBoolean As Boolean)
            _bw.Write(tBoolean)
        End Sub

        ''' <summary>
        ''' Scrive sullo stream 4 byte
        ''' </summary>
        ''' <param name="tSingle">Single da scrivere</param>
        Public Sub ndWrite(ByVal tSingle As Single)
            _bw.Write(tSingle)
        End Sub

        ''' <summary>
        ''' Scrive sullo stream 8 byte
        ''' </summary>
        ''' <param name="tDouble">Double da scrivere</param>
        Public Sub ndWrite(ByVal tDouble As Double)
            _bw.Write(tDouble)
        End Sub

        ''' <summary>
        ''' Scrive sullo stream 16 byte
        ''' </summary>
        ''' <param name="tDecimal">Decimal da scrivere</param>
        Public Sub ndWrite(ByVal tDecimal As Decimal)
            _bw.Write(tDecimal)
        End Sub

        ''' <summary>
        ''' Scrive sullo stream una stringa
        ''' </summary>
        ''' <param name="tString">Stringa da scrivere</param>
        Public Sub ndWrite(ByVal tString As String)
            _bw.Write(tString)
        End Sub

        ''' <summary>
        ''' Scrive sullo stream un array di byte
        ''' </summary>
        ''' <param name="arrByte">Array da scrivere</param>
        Public Sub ndWrite(ByVal arrByte() As Byte)
            _bw.Write(arrByte.Length)
            _bw.Write(arrByte)
        End Sub

        ''' <summary>
        ''' Scrive sullo stream la lista con chiave stringa e valori array di byte
        ''' </summary>
        ''' <param name="lst">Lista da scrivere</param>
        Public Sub ndWriteList(ByVal lst As Dictionary(Of String, Byte()))
            ' Each entry mirrors ndReadList: the key string, an Int32 length, then the bytes. A
            ' value of Nothing fails on Length.
            For Each item In lst
                _bw.Write(item.Key)
                _bw.Write(item.Value.Length)
                _bw.Write(item.Value)
            Next
        End Sub

        ''' <summary>
        ''' Restituisce il risultato della scrittura
        ''' </summary>
        Public Function ndData() As Byte()
            Return _ms.ToArray
        End Function

    End Class

    Public Class cls2(Of T)
        Public el1 As T
        Public el2 As T

        Public Sub New()
        End Sub

        Public Sub New(ByVal el1 As T, ByVal el2 As T)
            Me.el1 = el1
            Me.el2 = el2
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' Comparing with Nothing or an object of another type returns False.
            If Not TypeOf obj Is cls2(Of T) Then Return False
            Dim other As cls2(Of T) = DirectCast(obj, cls2(Of T))
            Return el1.Equals(other.el1) AndAlso el2.Equals(other.el2)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Equal pairs give equal hashes. Swapped pairs also collide, and a pair with el1 = el2
            ' always gives 0, e.g. 5 Xor 5 = 0.
            Return el1.GetHashCode() Xor el2.GetHashCode()
        End Function
    End Class

End Module

    ''' <summary>
    ''' Builds nested text. A root ("&lt;ul&gt;", "&lt;/ul&gt;") with a child ("&lt;li&gt;",
    ''' "&lt;/li&gt;") holding "x" renders as "&lt;ul&gt;&lt;li&gt;x&lt;/li&gt;&lt;/ul&gt;".
    ''' </summary>
    Public Class clsTreeString

        Private _start As String = ""
        Private _end As String = ""
        Private _contentBeforeChildren As StringBuilder
        Private _contentAfterChildren As StringBuilder

        Private _parent As clsTreeString = Nothing
        Private _children As New List(Of clsTreeString)

        Sub New(ByVal strStart As String, ByVal strEnd As String)
            _start = strStart
            _end = strEnd
            _parent = Nothing
        End Sub
        Private Sub New(ByVal strStart As String, ByVal strEnd As String, ByVal parent As clsTreeString)
            _start = strStart
            _end = strEnd
            _parent = parent
        End Sub

        ''' <summary>
        ''' strEnd defaults to an empty string, so a child with no closing text adds only its start
        ''' text and content.
        ''' </summary>
        Public Function ndAddChild(ByVal strStart As String, Optional ByVal strEnd As String = "") As clsTreeString

            Dim t As New clsTreeString(strStart, strEnd, Me)
            _children.Add(t)
            Return t
        End Function

        Public Function ndAddChild(ByVal stringTree As clsTreeString) As clsTreeString

            ' A tree that already has a different parent is rejected. Adding it again to this same
            ' parent is allowed and makes it appear twice in the output.
            If Not IsNothing(stringTree._parent) AndAlso stringTree._parent IsNot Me Then Throw New Exception("Non è possibile assegnare lo stesso stringTree a due padri diversi")
            stringTree._parent = Me
            _children.Add(stringTree)
            Return stringTree
        End Function

        Public Function ndAppend(ByVal value As String, Optional ByVal afterChildren As Boolean = False) As StringBuilder
            Dim t As StringBuilder = ndContent(afterChildren)
            t.Append(value)
            Return t
        End Function

        ''' <summary>
        ''' Each builder is created on first request with an initial capacity of 500. The returned
        ''' builder is live, so appending to it changes the output.
        ''' </summary>
        Public ReadOnly Property ndContent(Optional ByVal afterChildren As Boolean = False) As StringBuilder
            Get
                If afterChildren Then
                    If IsNothing(_contentAfterChildren) Then
                        _contentAfterChildren = New StringBuilder(500)
                    End If
                    Return _contentAfterChildren
                Else
                    If IsNothing(_contentBeforeChildren) Then
                        _contentBeforeChildren = New StringBuilder(500)
                    End If
                    Return _contentBeforeChildren
                End If
            End Get
        End Property

        ''' <summary>
        ''' The live list is returned. Items added to it directly keep whatever parent they already
        ''' had, and ndAddChild's check does not run.
        ''' </summary>
        Public ReadOnly Property ndChildren() As List(Of clsTreeString)
            Get
                Return _children
            End Get
        End Property

        ''' <summary>
        ''' The level must be between 0 and this node's level. A larger value walks past the root,
        ''' where _parent is Nothing.
        ''' </summary>
        Public Function ndParent(ByVal level As Integer) As clsTreeString

            Dim t As Integer = ndLevel()
            If t = level Then
                Return Me
            Else
                Return _parent.ndParent(level)
            End If
        End Function

        Public Function ndParent() As clsTreeString
            Return _parent
        End Function

        ''' <summary>
        ''' The root is level 0. Depth is recomputed on every call by walking to the root, so
        ''' ndParent(level) repeats that walk at each step up.
        ''' </summary>
        Public Function ndLevel() As Integer
            If _parent Is Nothing Then
                Return 0
            Else
                Return _parent.ndLevel + 1
            End If
        End Function

        Public Function ndToString() As String
            Dim sb As New StringBuilder(1000)
            appendToStringBuilder(sb)
            Return sb.ToString
        End Function
        Public Overrides Function ToString() As String
            Return ndToString()
        End Function
        ''' <summary>
        ''' Output order is start text, content before children, children in insertion order,
        ''' content after children, then end text. Builders that were never requested add nothing.
        ''' </summary>
        Private Sub appendToStringBuilder(ByVal sb As System.Text.StringBuilder)

            sb.Append(_start)
            If Not IsNothing(_contentBeforeChildren) Then
                sb.Append(_contentBeforeChildren.ToString)
            End If
            For i As Integer = 0 To _children.Count - 1
                _children(i).appendToStringBuilder(sb)
            Next
            If Not IsNothing(_contentAfterChildren) Then
                sb.Append(_contentAfterChildren.ToString)
            End If
            sb.Append(_end)
        End Sub
    End Class
