#Region "Imports"

Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

#End Region

Public Module ndXml

    ''' <summary>
    ''' The runtime type of obj drives the serializer, so obj must not be Nothing. The serialized
    ''' bytes are decoded as UTF-8 into the returned string.
    ''' </summary>
    Public Function ndObjToXml(ByVal obj As Object) As String

        Dim m As New MemoryStream
        Dim s As New XmlSerializer(obj.GetType)
        s.Serialize(m, obj)

        Dim encoding As New System.Text.UTF8Encoding
        Return encoding.GetString(m.ToArray)

    End Function

    ''' <summary>
    ''' Reverse of ndObjToXml; objType must match the root element, or XmlSerializer throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Function ndXmlToObj(ByVal objType As Type, ByVal xml As String) As Object

        Using sr As New StringReader(xml)
            Dim s As New XmlSerializer(objType)
            ndXmlToObj = s.Deserialize(sr)
        End Using

    End Function

    Public Function ndFormatXml(ByVal xmlToFormat As String) As String

        ' Input that _object.nvl turns into an empty string returns an empty string without being
        ' parsed.
        If (_object.nvl(xmlToFormat, "") = "") Then
            Return ""
        End If

        Dim doc As New System.Xml.XmlDocument
        Dim sw As System.IO.StringWriter
        Dim tx As System.Xml.XmlTextWriter

        ' With no resolver, external DTDs and entities are not fetched while loading.
        doc.XmlResolver = Nothing
        ' Malformed input throws XmlException to the caller.
        doc.LoadXml(xmlToFormat)

        ' Write the Xml into a formatted string.
        sw = New System.IO.StringWriter
        Try
            tx = New System.Xml.XmlTextWriter(sw)
            ' Indented output puts each element on its own line, indented two spaces per level,
            ' which is the writer's default.
            tx.Formatting = System.Xml.Formatting.Indented
            doc.Save(tx)
            Return sw.ToString
        Finally
            If Not sw Is Nothing Then
                sw.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Copies every attribute of the element the reader is on into a dictionary keyed with
    ''' ndGen.clsCaseInsensitiveEqualityComparer, or returns an empty one if there are none. The
    ''' reader is left on the last attribute. Two names that the comparer treats as equal would make
    ''' Add throw.
    ''' </summary>
    Public Function ndReadLstAtt(ByVal reader As XmlTextReader) As Dictionary(Of String, String)

        ndReadLstAtt = New Dictionary(Of String, String)(New ndGen.clsCaseInsensitiveEqualityComparer)

        If reader.HasAttributes Then
            'memorizzo gli attributi dell'elemento 
            Do While reader.MoveToNextAttribute
                ndReadLstAtt.Add(reader.Name, reader.Value)
            Loop
        End If

    End Function
    ''' <summary>
    ''' Moves to the next elementName element, bounded by endElementName, and returns its
    ''' attributes. With a filter, it skips elements until the value of attrFilterName equals
    ''' attrFilterValue. For example, with filter id = "7", it skips &lt;item id="3"/&gt; and
    ''' returns the attributes of &lt;item id="7"/&gt;. It returns Nothing if the search ends
    ''' without a match.
    ''' </summary>
    Public Function ndReadLstAtt(ByVal reader As XmlTextReader, ByVal elementName As String, Optional ByVal endElementName As String = "", Optional ByVal attrFilterName As String = "", Optional ByVal attrFilterValue As String = "") As Dictionary(Of String, String)

        ' Reading onward from an attribute position continues after the current element, so the
        ' search resumes correctly after each rejected candidate.
        Do While ndReadElement(reader, elementName, endElementName)
            If attrFilterName = "" Then
                Return ndReadLstAtt(reader)
            End If

            'controllo se l'elemento soddisfa i requisiti del filtro 
            Dim lstAtt As Dictionary(Of String, String) = ndReadLstAtt(reader)
            If lstAtt.ContainsKey(attrFilterName) AndAlso lstAtt(attrFilterName) = attrFilterValue Then
                'elemento trovato
                Return lstAtt
            End If
        Loop

        Return Nothing 'elemento non trovato

    End Function

    ''' <summary>
    ''' Reads forward to the next start tag named elementName and stops there with True. It returns
    ''' False when the document ends or, if endElementName is given, when that closing tag comes
    ''' first. A self-closing &lt;list/&gt; produces no EndElement node, so it does not stop the
    ''' search.
    ''' </summary>
    Public Function ndReadElement(ByVal reader As XmlTextReader, ByVal elementName As String, Optional ByVal endElementName As String = "") As Boolean

        If endElementName = "" Then
            'esiste solo startElement
            Do While reader.Read
                ' reader.Name is the qualified name, so "x:item" does not match "item".
                If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = elementName Then
                    Return True
                End If
            Loop
            Return False

        Else
            'è fornito anche l'endElement di controllo. non tiene conto dei sotto-elementi
            Do While reader.Read
                If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = elementName Then
                    Return True
                End If
                ' For example, searching "b" with end "list" in <list><a/></list><b/> returns
                ' False at </list> and never reaches <b/>.
                If reader.NodeType = XmlNodeType.EndElement AndAlso reader.Name = endElementName Then
                    Return False
                End If
            Loop

            Return False

        End If

    End Function
    ''' <summary>
    ''' Repeats the unbounded search until a match appears at the given Depth, where the root
    ''' element has depth 0. Matches at other depths are consumed and skipped.
    ''' </summary>
    Public Function ndReadElement(ByVal reader As XmlTextReader, ByVal elementName As String, ByVal depth As Integer) As Boolean

        Do While ndReadElement(reader, elementName)
            If reader.Depth = depth Then
                Return True
            End If
        Loop

        Return False

    End Function

    ''' <summary>
    ''' Builds a &lt;root&gt; document in memory in which each element has an ndType attribute
    ''' naming how its text should be converted back; clsXmlReader reads this format. Call ndGetXml
    ''' once, after all writes, because it closes the root element.
    ''' </summary>
    Public Class clsXmlWriter
        Private ms As MemoryStream
        Private txtWriter As System.Xml.XmlTextWriter

        Sub New()

            ' Initial capacity of 1000 bytes; the stream grows as needed.
            ms = New System.IO.MemoryStream(1000)
            txtWriter = New System.Xml.XmlTextWriter(ms, System.Text.Encoding.UTF8)

            txtWriter.WriteStartElement("root")

        End Sub

        Public Sub ndWrite(ByVal elementName As String, ByVal value As String)
            Me.txtWriter.WriteStartElement(elementName)
            Me.txtWriter.WriteStartAttribute("ndType")
            Me.txtWriter.WriteString("string")
            Me.txtWriter.WriteEndAttribute()
            Me.txtWriter.WriteString(value)
            Me.txtWriter.WriteEndElement()
        End Sub
        Public Sub ndWrite(ByVal elementName As String, ByVal value As Boolean)
            Me.txtWriter.WriteStartElement(elementName)
            Me.txtWriter.WriteStartAttribute("ndType")
            Me.txtWriter.WriteString("boolean")
            Me.txtWriter.WriteEndAttribute()
            Me.txtWriter.WriteValue(value)
            Me.txtWriter.WriteEndElement()
        End Sub
        Public Sub ndWrite(ByVal elementName As String, ByVal value As Long)
            Me.txtWriter.WriteStartElement(elementName)
            Me.txtWriter.WriteStartAttribute("ndType")
            Me.txtWriter.WriteString("long")
            Me.txtWriter.WriteEndAttribute()
            ' The Long is turned into text by VB's implicit conversion, and clsXmlReader converts
            ' it back with CType.
            Me.txtWriter.WriteString(value)
            Me.txtWriter.WriteEndElement()
        End Sub
        Public Sub ndWrite(ByVal elementName As String, ByVal value As Decimal)
            Me.txtWriter.WriteStartElement(elementName)
            Me.txtWriter.WriteStartAttribute("ndType")
            Me.txtWriter.WriteString("decimal")
            Me.txtWriter.WriteEndAttribute()
            ' The implicit conversion uses the current culture's decimal separator, and so does
            ' the reader's CType, so writer and reader must share that culture for the value to
            ' read back.
            Me.txtWriter.WriteString(value)
            Me.txtWriter.WriteEndElement()
        End Sub
        Public Sub ndWrite(ByVal elementName As String, ByVal value() As Byte)
            Me.txtWriter.WriteStartElement(elementName)
            Me.txtWriter.WriteStartAttribute("ndType")
            Me.txtWriter.WriteString("byte()")
            Me.txtWriter.WriteEndAttribute()
            ' WriteValue encodes the bytes as Base64, which clsXmlReader decodes with
            ' FromBase64String.
            Me.txtWriter.WriteValue(value)
            Me.txtWriter.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Closes the root element and flushes before copying the stream; the bytes are decoded as
        ''' UTF-8 by _byteArray.ndToStr.
        ''' </summary>
        Public Function ndGetXml() As String

            Me.txtWriter.WriteEndElement()
            Me.txtWriter.Flush()

            Return _byteArray.ndToStr(ms.ToArray, ndEnum.enTextEncoding.UTF8)

        End Function

    End Class
    ''' <summary>
    ''' Parses text in the clsXmlWriter format into a dictionary from element name to a value
    ''' converted according to its ndType attribute.
    ''' </summary>
    Public Class clsXmlReader

        Public ndLstElements As New Dictionary(Of String, Object)


        Public Sub New(ByVal xml As String)

            ' The string is encoded to UTF-8 bytes and read back from memory; a reader with no
            ' XmlResolver does not fetch external resources.
            Dim ms As New MemoryStream(_string.ndToByteArray(xml, ndEnum.enTextEncoding.UTF8))
            Dim txtReader As New System.Xml.XmlTextReader(ms)
            txtReader.XmlResolver = Nothing

            Dim elementName As String = ""
            Dim elementType As String = ""
            Do While txtReader.Read
                Select Case txtReader.NodeType
                    Case XmlNodeType.Element
                        elementName = txtReader.Name
                        ' Every element, the root wrapper included, gets an entry that stays
                        ' Nothing until text arrives; an empty element such as an empty string
                        ' value therefore stays Nothing. A repeated element name makes Add throw
                        ' ArgumentException.
                        ndLstElements.Add(elementName, Nothing)
                        ' GetAttribute returns Nothing when the attribute is missing, and such an
                        ' element's text then matches no case below and is ignored.
                        elementType = txtReader.GetAttribute("ndType")

                    Case XmlNodeType.Text
                        Dim elementValue As String = txtReader.Value

                        ' The text of the most recently opened element is converted by its ndType,
                        ' for example "123" with type long becomes 123L; an unknown ndType leaves
                        ' the value Nothing.
                        Select Case elementType
                            Case "string"
                                ndLstElements(elementName) = elementValue
                            Case "boolean"
                                ndLstElements(elementName) = CType(elementValue, Boolean)
                            Case "long"
                                ndLstElements(elementName) = CType(elementValue, Long)
                            Case "decimal"
                                ndLstElements(elementName) = CType(elementValue, Decimal)
                            Case "byte()"
                                ndLstElements(elementName) = Convert.FromBase64String(elementValue)
                        End Select

                End Select

            Loop

        End Sub

        ''' <summary>
        ''' An element name that was not read throws KeyNotFoundException.
        ''' </summary>
        Default Public ReadOnly Property item(ByVal elementName As String) As Object
            Get
                'funzione ridondante
                Return ndLstElements(elementName)
            End Get
        End Property

    End Class

End Module
