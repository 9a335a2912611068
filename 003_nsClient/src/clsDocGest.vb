Imports System.IO

''' <summary>
''' The client's documents: published to and read from the server (_doc), opened from temporary
''' copies, and the templates of the modelli folder kept in step with the server's.
''' </summary>
Public Class clsDocGest
    Inherits nsControls.clsDocGest

    Public Function fnPublishDoc(ByVal name As String, ByVal compress As Boolean, ByVal fileName As String) As Long
        Return fnPublishDoc(name, compress, File.ReadAllBytes(fileName))
    End Function

    Public Function fnPublishDoc(ByVal name As String, ByVal compress As Boolean, ByVal data As Byte()) As Long
        Return modAvvio.RO.fnNewDoc(name, compress, data).id
    End Function

    Public Function fnRetrieveDoc(ByVal idDoc As Long) As clsDoc
        Dim ris = modAvvio.RO.fnReadDoc(idDoc)
        Return New clsDoc With {.name = ris.name, .extension = ris.extension, .data = ris.data}
    End Function

    ''' <summary>
    ''' A copy of the template in the temporary folder, with the template's extension.
    ''' </summary>
    Public Function fnCreateTempDoc(ByVal template As String, ByVal [readOnly] As Boolean) As String
        Dim f As String = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(template) & "_" & Path.GetRandomFileName() & Path.GetExtension(template))
        File.Copy(template, f)
        If [readOnly] Then File.SetAttributes(f, FileAttributes.ReadOnly)
        Return f
    End Function

    Public Function fnOpenWordDoc(ByVal owner As Form, ByVal fileName As String) As clsDocOpen
        Dim wordApp As New ns.nsOffice.clsWordApp(False)
        Return New clsDocOpen(fileName, -1, Nothing) With {.ndWordDoc = wordApp.fnOpenDoc(fileName, False)}
    End Function

    ''' <summary>
    ''' Fetches from the server the templates of its modelli folder that the client's lacks or has in
    ''' another version.
    ''' </summary>
    Public Sub ndSyncModelliFolder()
        Dim cartella As String = Path.Combine(modAvvio.app.path, "modelli")
        For Each diff In modAvvio.RO.fnSyncModelliFolder().lstFileSync
            If diff.ndDiff = ns.ndEnum.enCheckDiff.deleted Then Continue For
            Dim ris = modAvvio.RO.fnGetFile(Path.Combine("modelli", diff.ndFile.nome))
            If ris.ndEsito <> nsServer.clsRemObjectB.clsGetFileRis.enEsitoRiceviFile.successo Then Throw New IOException(ris.ndErrore)
            Dim f As String = Path.Combine(cartella, diff.ndFile.nome)
            ns.ndIO.ndWriteFile(f, ris.ndFile, True)
            File.SetLastWriteTime(f, ris.ndDataUltimaModifica)
        Next
    End Sub

    ''' <summary>
    ''' A document read from the server.
    ''' </summary>
    Public Class clsDoc
        Public name As String
        Public extension As String
        Public data As Byte()

        ''' <summary>
        ''' Writes the document to a temporary file and opens it with the program the system gives
        ''' for its type; evClosed tells when that program ends, and whether the file was changed.
        ''' </summary>
        Public Function fnOpen(ByVal owner As Form, ByVal docGest As clsDocGest, ByVal docId As Long, ByVal [readOnly] As Boolean) As clsDocOpen
            Dim f As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), name & extension)
            ns.ndIO.ndWriteFile(f, data, True)
            If [readOnly] Then File.SetAttributes(f, FileAttributes.ReadOnly)
            Dim aperto As New clsDocOpen(f, docId, New Dictionary(Of String, Object))
            aperto.fnStart()
            Return aperto
        End Function
    End Class

    Public Class clsDocOpen
        Public ReadOnly fileName As String
        Public ReadOnly docId As Long
        Public ReadOnly lstPar As Dictionary(Of String, Object)
        Public ndWordDoc As ns.nsOffice.clsWordDoc
        Public Event evClosed(ByVal sender As Object, ByVal e As clsClosedPar)

        Public Sub New(ByVal fileName As String, ByVal docId As Long, ByVal lstPar As Dictionary(Of String, Object))
            Me.fileName = fileName
            Me.docId = docId
            Me.lstPar = lstPar
        End Sub

        Friend Sub fnStart()
            Dim scritto As Date = File.GetLastWriteTime(fileName)
            Dim p As Process = Process.Start(New ProcessStartInfo(fileName) With {.UseShellExecute = True})
            If IsNothing(p) Then Return
            p.EnableRaisingEvents = True
            AddHandler p.Exited, Sub() RaiseEvent evClosed(Me, New clsClosedPar With {.isModified = File.GetLastWriteTime(fileName) <> scritto, .fileName = fileName, .docId = docId, .lstPar = lstPar})
        End Sub

        Public Class clsClosedPar
            Public isModified As Boolean
            Public fileName As String
            Public docId As Long
            Public lstPar As Dictionary(Of String, Object)
        End Class
    End Class
End Class
