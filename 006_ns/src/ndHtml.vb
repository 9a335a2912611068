' Web helpers: a shared JSON serializer, file downloads over WebClient to disk or to a byte array,
' and HTML encoding. The credential overloads first attach a Basic credential for the exact
' download URL through ndAuthenticate, then download as the plain overloads do. Each call creates
' and disposes its own WebClient.
Imports System.Web.Script.Serialization
Imports System.Net
Imports System.Net.Cache

Public Module ndHtml
    Private _jsonSerializer As JavaScriptSerializer
    ''' <summary>
    ''' Built on first read and reused afterwards, so any setting changed on the returned serializer
    ''' affects every later caller.
    ''' </summary>
    Public ReadOnly Property ndJsonSerializer() As JavaScriptSerializer
        Get
            If IsNothing(_jsonSerializer) Then
                _jsonSerializer = New JavaScriptSerializer
                ' Raising the limit to Integer.MaxValue lets large payloads serialize instead of
                ' failing the default length check.
                _jsonSerializer.MaxJsonLength = Integer.MaxValue
            End If

            Return _jsonSerializer
        End Get
    End Property

    Public Sub ndDownloadFile(fileUrlSource As String, fileNameDest As String)
        Using client As New WebClient()
            client.DownloadFile(fileUrlSource, fileNameDest)
        End Using
    End Sub

    Public Function ndDownloadFileAsArray(fileUrlSource As String) As Byte()
        Using client As New WebClient()
            Return client.DownloadData(fileUrlSource)
        End Using
    End Function

    Public Sub ndDownloadFile(fileUrlSource As String, fileNameDest As String, userName As String, pwd As String)
        Using client As New WebClient()
            ndAuthenticate(client, fileUrlSource, userName, pwd)
            client.DownloadFile(fileUrlSource, fileNameDest)
        End Using
    End Sub

    Public Function ndDownloadFileAsArray(fileUrlSource As String, userName As String, pwd As String) As Byte()
        Using client As New WebClient()
            ndAuthenticate(client, fileUrlSource, userName, pwd)
            Return client.DownloadData(fileUrlSource)
        End Using
    End Function

    Public Function ndHtmlEncode(textToEncode As String, Optional flgReplaceCrLf As Boolean = True) As String
        Dim ris As String = System.Web.HttpUtility.HtmlEncode(textToEncode)
        ' Only CRLF pairs become <br/>; a lone LF or CR is left as it is.
        If flgReplaceCrLf Then ris = ris.Replace(vbCrLf, "<br/>")
        Return ris
    End Function

    Private Sub ndAuthenticate(req As WebClient, fileUrlSource As String, userName As String, pwd As String)
        Dim cache As New CredentialCache()
        ' The credential is registered only for this URI with the Basic scheme, so it is offered
        ' only for requests to that address.
        cache.Add(New Uri(fileUrlSource), "Basic", New NetworkCredential(userName, pwd))
        req.Credentials = cache
    End Sub

End Module
