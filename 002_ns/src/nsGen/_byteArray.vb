Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.security.cryptography
Imports System.text
Imports System.IO.Compression
Imports Welvevik.VB.Comments
Imports ns.nsAppoggio
Namespace nsGen
Public Module _byteArray
   <VBXmlComment("Restituisce una stringa partendo da un array di byte contenente i codici ascii della stringa (da 0 a 255)")>
   <VBXC_Param("arrByte", "Array contenente i codici ascii della stringa")>
   <Obsolete("ndToStr")>
   Public Function fnByteToStr(ByVal arrByte() As Byte) As String
      ' The result depends on the platform's default encoding, so the same bytes can decode
      ' differently on another machine.
      Return Encoding.Default.GetString(arrByte)
   End Function
   <Obsolete("ndHashSHA1")>
   <VBXmlComment("Restituisce il codice hash ricavato dall'array di byte passato come parametro")>
   <VBXC_Param("arrByte", "Array da cui ricavare il codice hash")>
   Public Function fnHashSHA1(ByVal arrByte() As Byte) As Byte()
      Dim sha As System.Security.Cryptography.SHA1
      sha = SHA1.Create
      Return sha.ComputeHash(arrByte)
   End Function

   <VBXmlComment("Restituisce un array di byte decrittografato ricavato dall'array di byte passato come parametro")>
   <VBXC_Param("arrByte", "Array da decrittografare")>
   <Obsolete("ndDecrypt")>
   Public Function fnDecrypt(ByVal arrByte() As Byte) As Byte()
      Dim valoreRitorno As Byte()
      Dim rj As Rijndael
      rj = Rijndael.Create()
      rj.BlockSize = 256
      Dim enc As ICryptoTransform
      enc = rj.CreateDecryptor(_Appoggio.k2, _Appoggio.i2)
      valoreRitorno = enc.TransformFinalBlock(arrByte, 0, arrByte.Length)
      Return valoreRitorno
   End Function
   <VBXmlComment("Restituisce un array di byte decrittografato ricavato dall'array di byte passato come parametro")>
   <VBXC_Param("arrByte", "Array da decrittografare")>
   <VBXC_Param("i", "Vettore di inizializzazione")>
   <VBXC_Param("k", "Chiave")>
   <Obsolete("ndDecrypt")>
   Public Function fnDecrypt(ByVal arrByte() As Byte, ByVal k() As Byte, ByVal i() As Byte) As Byte()
      Dim valoreRitorno As Byte()
      Dim rj As Rijndael
      rj = Rijndael.Create()
      rj.BlockSize = 256
      Dim enc As ICryptoTransform
      enc = rj.CreateDecryptor(k, i)
      valoreRitorno = enc.TransformFinalBlock(arrByte, 0, arrByte.Length)
      Return valoreRitorno
   End Function
   <VBXmlComment("Restituisce true se i due array sono uguali")>
   <VBXC_Param("b1", "Primo array del confronto")>
   <VBXC_Param("b2", "Secondo array del confronto")>
   <Obsolete("ndIsEqual")>
   Public Function fnEquals(ByVal b1() As Byte, ByVal b2() As Byte) As Boolean
      If b1.Length <> b2.Length Then
         Return False
      End If
      For i As Integer = 0 To b1.Length - 1
         If b1(i) <> b2(i) Then
            Return False
         End If
      Next
      Return True
   End Function
   <VBXmlComment("Deserializza un oggetto utilizzando il binaryFormatter")>
   <VBXC_Param("flusso", "Oggetto da deserializzare")>
   <Obsolete("ndDeserialize")>
   Public Function fnDeserialize(ByVal flusso() As Byte) As Object
      Dim b As New BinaryFormatter
      b.Binder = New clsBinderValoriSemplici
      Dim m As New MemoryStream(flusso)
      Return b.Deserialize(m)
   End Function
   <VBXmlComment("Comprime un array di byte e lo restituisce come risultato")>
   <VBXC_Param("dati", "Array da comprimere")>
   <Obsolete("ndZip")>
   Public Function fnZip(ByVal dati() As Byte) As Byte()
      Dim m As New MemoryStream, z As GZipStream
      z = New GZipStream(m, CompressionMode.Compress, True)
      z.Write(dati, 0, dati.Length)
      z.Close()
      Return m.ToArray
   End Function
   <VBXmlComment("Decomprime un array di byte e lo restituisce come risultato")>
   <VBXC_Param("dati", "Array da decomprimere")>
   <Obsolete("ndUnzip")>
   Public Function fnUnzip(ByVal dati() As Byte) As Byte()
      Dim m As MemoryStream
      m = New MemoryStream(1000)
      ns._byteArray.ndUnzip(dati, m)
      Return m.ToArray
   End Function
   <VBXmlComment("Decomprime un array di byte scrivendo il flusso in uno stream")>
   <VBXC_Param("dati", "Array da decomprimere")>
   <VBXC_Param("streamOutput", "Stream in cui decomprimere")>
   <Obsolete("ndUnzip")>
   Public Sub fnUnzip(ByVal dati() As Byte, ByVal streamOutput As Stream)
      Dim readByte As Integer
      Dim b() As Byte, memoryStream As MemoryStream
      Dim gZip As GZipStream
      ReDim b(999)
      memoryStream = New MemoryStream(dati)
      gZip = New GZipStream(memoryStream, CompressionMode.Decompress, True)
      Do
         readByte = gZip.Read(b, 0, 1000)
         If readByte = 0 Then
            Exit Do
         End If
         streamOutput.Write(b, 0, readByte)
      Loop
   End Sub
End Module
End Namespace
