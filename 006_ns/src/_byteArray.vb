Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text

Public Module _byteArray


    ''' <summary>
    ''' Ritorna la stringa contenuta nell'array di Byte [ASCII], N.B. non verrano trovate lettere accentate
    ''' </summary>
    ''' <param name="arrByte"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToStr(ByVal arrByte() As Byte) As String
        If IsNothing(arrByte) Then Return ""
        Return System.Text.Encoding.ASCII.GetString(arrByte)
    End Function

    ''' <summary>
    ''' Ritorna la stringa contenuta nell'array di Byte
    ''' </summary>
    ''' <param name="arrByte"></param>
    ''' <param name="textEncoding"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToStr(ByVal arrByte() As Byte, ByVal textEncoding As ndEnum.enTextEncoding) As String
        If IsNothing(arrByte) Then Return ""
        Select Case textEncoding
            Case ndEnum.enTextEncoding.ASCII
                Return ndToStr(arrByte)
            Case ndEnum.enTextEncoding.UTF8
                Return System.Text.UTF8Encoding.UTF8.GetString(arrByte)
            Case ndEnum.enTextEncoding.UTF16
                'ES: Se la mia stringa è "Œ" con la ndToStr ottengo "" perchè la codifica ASCII non supporta la Œ
                'Mentre usando la UnicodeEncoding.Unicode la OŒ
                Return System.Text.UnicodeEncoding.Unicode.GetString(arrByte)
                'ES: Se la mia stringa è "€" con la funzione ndToStr ottengo ".",mentre con System.Text.UnicodeEncoding.Unicode ottengo "€"
                'ES: Se la mia stringa è "’" con la funzione ndToStr ottengo "'",mentre con System.Text.UnicodeEncoding.Unicode ottengo "’"
            Case Else
                Throw New Exception("Formato non supportato dalla funzione ndToStr")
        End Select

    End Function


    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndHashSHA1(ByVal arrByte() As Byte) As Byte()
        Dim sh1 As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()

        Return sh1.ComputeHash(arrByte)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ndHashMD5(ByVal arrByte() As Byte) As Byte()
        Dim md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()

        Return md5.ComputeHash(arrByte)
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndDecrypt(ByVal arrByte() As Byte) As Byte()
        'In realta Rijndael è il metodo di Advanced Encryption Standard (AES)
        Dim ri As System.Security.Cryptography.Rijndael = System.Security.Cryptography.Rijndael.Create()
        ri.BlockSize = 256
        Dim rd As System.Security.Cryptography.ICryptoTransform = ri.CreateDecryptor(costanti.k2, costanti.i2)
        Return rd.TransformFinalBlock(arrByte, 0, arrByte.Length)
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndDecrypt(ByVal arrByte() As Byte, ByVal k() As Byte, ByVal i() As Byte) As Byte()
        'In realta Rijndael è il metodo di Advanced Encryption Standard (AES)
        Dim ri As System.Security.Cryptography.Rijndael = System.Security.Cryptography.Rijndael.Create()
        ri.BlockSize = 256
        Dim rd As System.Security.Cryptography.ICryptoTransform = ri.CreateDecryptor(k, i)
        Return rd.TransformFinalBlock(arrByte, 0, arrByte.Length)

    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndCrypt(ByVal arr() As Byte) As Byte()
        Return ndCrypt(arr, costanti.k2, costanti.i2)
    End Function

    <System.Runtime.CompilerServices.Extension()> _
     Public Function ndCrypt(ByVal arr() As Byte, ByVal k() As Byte, ByVal i() As Byte) As Byte()

        Dim ri As System.Security.Cryptography.Rijndael = System.Security.Cryptography.Rijndael.Create()
        ri.BlockSize = 256 'Lunghezza del blocco criptato.
        Dim t As System.Security.Cryptography.ICryptoTransform = ri.CreateEncryptor(k, i)
        Return t.TransformFinalBlock(arr, 0, arr.Length) 'Byte criptati

    End Function

    ''' <summary>
    ''' Metodo che ritorna un codice della lunghezza minima possibile
    ''' Il maxCode
    ''' N.B. per ottenere codici più corti ma meno randomici usare questo metodo con una chiave più corta!!!!
    ''' </summary>
    ''' <param name="arrayByte"></param>
    ''' <param name="maxCodeLength">[2 ifinito] lunghezza massima del codice</param>
    ''' <param name="blockLength">[2 infinito] lunghezza blocco, serve per inserire un separatore '-'</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToCodeString(ByVal arrayByte() As Byte, Optional maxCodeLength As Integer = Integer.MaxValue, Optional ByVal blockLength As Integer = Integer.MaxValue) As String
        Dim s As String = ""
        Dim i As Integer

        For i = 0 To arrayByte.Length - 1
            Dim b As Byte = arrayByte(i)
            Dim a As Byte = b Mod 16
            Dim c As Byte = b \ 16

            If ((i * 2) Mod blockLength = 0 AndAlso i <> 0) Then
                s &= "-" & costanti.caratteriFacili(a) & costanti.caratteriFacili(c)

            ElseIf ((i * 2 + 1) Mod blockLength = 0) Then
                s &= costanti.caratteriFacili(a) & "-" & costanti.caratteriFacili(c)
            Else
                s &= costanti.caratteriFacili(a) & costanti.caratteriFacili(c)
            End If
            If ((i + 1) * 2 >= maxCodeLength) Then Exit For
        Next

        If (i < arrayByte.Length AndAlso (i + 1) * 2 > maxCodeLength) Then
            Return s.Substring(0, s.Length - 1)
        Else
            Return s
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToBase64String(ByVal arrayByte() As Byte) As String
        Return Convert.ToBase64String(arrayByte)
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndIsEqual(ByVal b1() As Byte, ByVal b2() As Byte) As Boolean
        Return _object.ndIsEqual(b1, b2, False)

    End Function


#Region "ZIP"


    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndDeserialize(ByVal flusso() As Byte) As Object
        Dim formatter As New BinaryFormatter
        formatter.Binder = New clsBinderValoriSemplici
        Dim ms As New System.IO.MemoryStream(flusso)
        Return formatter.Deserialize(ms)
    End Function

    ''' <summary>
    ''' Lets the binary formatter build plain values alone (primitive types, String, Decimal, Date, TimeSpan, Guid,
    ''' DBNull), arrays of them and the generic lists and dictionaries that hold them: any other type is refused, as
    ''' it could run code of its own while it is rebuilt from bytes that someone else wrote.
    ''' </summary>
    Friend Class clsBinderValoriSemplici
        Inherits Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName, True)
            If Not fnAmmesso(t) Then Throw New Runtime.Serialization.SerializationException("Tipo " & t.FullName & " non ammesso")
            Return t
        End Function

        Private Function fnAmmesso(t As Type) As Boolean
            If t.IsArray Then Return fnAmmesso(t.GetElementType)
            If t.Assembly IsNot GetType(Object).Assembly Then Return False
            If t.Namespace = "System.Collections.Generic" Then Return t.GetGenericArguments.All(AddressOf fnAmmesso)
            Return t.IsPrimitive OrElse {GetType(Object), GetType(String), GetType(Decimal), GetType(Date), GetType(TimeSpan), GetType(Guid), GetType(DBNull)}.Contains(t)
        End Function
    End Class

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndResizeImg(ByRef imgArr() As Byte, ByVal newWidth As Integer, ByVal fileType As Drawing.Imaging.ImageFormat, Optional ByVal compositingQuality As System.Drawing.Drawing2D.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality,
    Optional smoothingMode As System.Drawing.Drawing2D.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality,
       Optional interpolationMode As System.Drawing.Drawing2D.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic) As Byte()

        Using ms As New System.IO.MemoryStream(imgArr)
            Using img As Drawing.Image = Drawing.Image.FromStream(ms)
                Dim newHeight As Integer = img.Height * (newWidth / img.Width)


                Using bmp As New Drawing.Bitmap(newWidth, newHeight)
                    Using Gfx As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                        Gfx.CompositingQuality = compositingQuality
                        Gfx.SmoothingMode = smoothingMode
                        Gfx.InterpolationMode = interpolationMode
                        Gfx.DrawImage(img, 0, 0, newWidth, newHeight)
                        Using bmpArr As New System.IO.MemoryStream(ms.Length)
                            bmp.Save(bmpArr, fileType)
                            Return bmpArr.ToArray
                        End Using
                    End Using
                End Using
            End Using
        End Using
    End Function
        ''' <summary>
        ''' Converte in Jpg ritornando l'array associato
        ''' </summary>
    ''' <param name="imgArr"></param>
        ''' <param name="quality">tra 0 e 100, dove 100 significa massima qualità</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndConvertImgToJpg(ByRef imgArr() As Byte, ByVal quality As Long) As Byte()
        Using ms As New System.IO.MemoryStream(imgArr)
            Using img As Drawing.Image = Drawing.Image.FromStream(ms)
                Using bmp As New Drawing.Bitmap(ms)
                    'Encoder che permette la conversioni del formato
                    Dim myImageCodecInfo As Drawing.Imaging.ImageCodecInfo = ndGetEncoderInfo("image/jpeg")

                    'Parametro passato all'encoder;
                    Dim myEncoderParameters As New System.Drawing.Imaging.EncoderParameters(1)

                    'Qualità dell'immagine specificata come parametro
                    Dim myEncoder As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Quality
                    Dim myEncoderParameter As New System.Drawing.Imaging.EncoderParameter(myEncoder, quality)
                    myEncoderParameters.Param(0) = myEncoderParameter


                    Using bmpArr As New System.IO.MemoryStream(ms.Length)
                        bmp.Save(bmpArr, myImageCodecInfo, myEncoderParameters)
                        Return bmpArr.ToArray
                    End Using
                End Using
            End Using
        End Using
    End Function


    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndZip(ByVal dati() As Byte) As Byte()
        'GZip è un ottimo algoritmo per la compressione dei dati
        'Documentation can be at http://www.gzip.org/#docs.
        Dim sm As New System.IO.MemoryStream
        Dim gz As New System.IO.Compression.GZipStream(sm, System.IO.Compression.CompressionMode.Compress, True)
        gz.Write(dati, 0, dati.Length)
        gz.Close()
        Return sm.ToArray

    End Function

    ''' <summary>
    ''' Unzippe i dati contenuti nell'array di Byte
    ''' </summary>
    ''' <param name="dati"></param>
    ''' <returns></returns>
    ''' <remarks>La dimensione dell'array di byte dev'essere inferiore a 2147483647 [Integer.MaxValue] </remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndUnzip(ByVal dati() As Byte) As Byte()
        Dim sm As New System.IO.MemoryStream(1000)
        ndUnzip(dati, sm)
        Return sm.ToArray()
    End Function

    ''' <summary>
    ''' Unzip the stream of data in the streamOutput.
    ''' </summary>
    ''' <param name="dati"></param>
    ''' <param name="streamOutput">Stream output destination</param>
    ''' <remarks></remarks>
    Public Sub ndUnzip(ByVal dati() As Byte, streamOutput As System.IO.Stream)
        Dim arrByte(999) As Byte

        Using sm As New System.IO.MemoryStream(dati)
            Using gz As New System.IO.Compression.GZipStream(sm, System.IO.Compression.CompressionMode.Decompress, True)
                While (True)
                    Dim lenLetti As Integer = gz.Read(arrByte, 0, 1000)
                    If (lenLetti = 0) Then Exit Sub
                    streamOutput.Write(arrByte, 0, lenLetti)
                End While
            End Using
        End Using
    End Sub
    Private Function ndGetEncoderInfo(ByVal mimeType As String) As Drawing.Imaging.ImageCodecInfo

        Dim encoders() As System.Drawing.Imaging.ImageCodecInfo
        encoders = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()

        Dim info As System.Drawing.Imaging.ImageCodecInfo
        For Each info In encoders
            If info.MimeType = mimeType Then Return info
        Next
        Return Nothing

    End Function

#End Region


End Module
