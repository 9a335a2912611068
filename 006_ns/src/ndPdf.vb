Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports System.Security.Permissions
Imports System.Text

Public Module ndPdf

    <Flags()>
    Public Enum enPdfEncryptionType
        ''' <summary>
        ''' Flags values are passed to SetEncryption as the encryption-type argument.
        ''' </summary>
        encryption_aes_128 = &H2 '    AES encryption with 128 bit key
        do_not_encrypt_metadata = &H8 '        internal use only, per PDF spec
    End Enum

    <Flags()>
    Public Enum enPdfPermissions
        allow_assembly = &H400
        allow_copy = &H10 '    in revisions 2 to 4, allow the extraction of text and images from the document (see standard security handler in the PDF spec for more details)
        allow_degraded_printing = &H4 '    in revision 3 and later, allow the printing of a low resolution version of the document
        allow_fill_in = &H100 '    in revision 3 and later, allow the filling of existing fields in the document, including the signature fields
        allow_modify_annotations = &H20 '    allow the modification of annotations
        allow_modify_contents = &H8
        ''' <summary>
        ''' &amp;H804 is &amp;H800 plus &amp;H4, so allow_printing also sets the
        ''' allow_degraded_printing bit.
        ''' </summary>
        allow_printing = &H804 '    allow the printing of the document
        allow_screenreaders = &H200 '    in revision 2 allow the extraction of text and images from the document

    End Enum

    ''' <summary>
    ''' Both passwords become ASCII bytes through _string.ndToByteArray. The file can only be opened
    ''' with passwords that give the same bytes.
    ''' </summary>
    Function ndEncrypt(filePdf() As Byte, userPwd As String, ownerPwd As String, permissions As enPdfPermissions, encryptionType As enPdfEncryptionType) As Byte()
        Dim pdfReader As PdfReader = New PdfReader(filePdf)

        ' The source length is only an initial capacity. The stream grows as needed.
        Dim ms As MemoryStream = New MemoryStream(filePdf.Length)
        Dim pdfStamper As PdfStamper = New PdfStamper(pdfReader, ms)
        pdfStamper.SetEncryption(_string.ndToByteArray(userPwd, ndEnum.enTextEncoding.ASCII), _string.ndToByteArray(ownerPwd, ndEnum.enTextEncoding.ASCII), permissions, encryptionType)
        ' The stamper must be closed before ms.ToArray so the output is complete. ToArray still
        ' works on a closed MemoryStream.
        pdfStamper.Close()

        pdfReader.Close()
        Return (ms.ToArray())
    End Function

    ''' <summary>
    ''' The source is read with the owner password, then written again through a stamper, without
    ''' encryption.
    ''' </summary>
    Function ndDecrypt(filePdf() As Byte, ownerPwd As String) As Byte()
        'decrypt PDF

        Dim pdfReader As PdfReader = New PdfReader(filePdf, _string.ndToByteArray(ownerPwd, ndEnum.enTextEncoding.ASCII))
        Dim ms As MemoryStream = New MemoryStream(filePdf.Length)
        Dim pdfStamper As PdfStamper = New PdfStamper(pdfReader, ms)
        pdfStamper.Close()

        pdfReader.Close()
        Return (ms.ToArray())
    End Function

End Module
