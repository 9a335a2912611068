' Wraps two SOAP proxies of a report server: a catalog service that reads and saves report
' definitions, and an execution service that renders reports. Each proxy is created on first use
' from the base url given to the constructor, signs in with the current Windows credentials, and
' is reused by the same instance from then on. ndGetReportDefinitionXml parses the bytes that
' ndGetReportDefinition returns. ndRender runs its calls in a fixed order: attach an execution
' header, load the report, set parameters, render to PDF. ndTimeout applies to the execution proxy
' only.
Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Web.Services.Protocols

Public Class clsRS
    ''' <summary>
    ''' Stays Nothing until ndRS is first read, so an instance that only renders never builds the
    ''' catalog proxy.
    ''' </summary>
    Private _RS As RS.ReportingService2010
    Private _RE As RE.ReportExecutionService
    ''' <summary>
    ''' Base address without a trailing slash, because each proxy appends "/" and its .asmx file
    ''' name: a base X becomes X &amp; "/ReportService2010.asmx".
    ''' </summary>
    Private ReadOnly _url As String

    Public Sub New(url As String)
        _url = url
    End Sub

    Private ReadOnly Property ndRS As RS.ReportingService2010
        Get
            ' Credentials and Url are set only when the proxy is created, so they stay fixed for
            ' this instance.
            If IsNothing(_RS) Then
                _RS = New RS.ReportingService2010
                _RS.Credentials = Net.CredentialCache.DefaultCredentials
                _RS.Url = _url & "/" & "ReportService2010.asmx"
            End If
            Return _RS
        End Get
    End Property

    Private ReadOnly Property ndRE As RE.ReportExecutionService
        Get
            If IsNothing(_RE) Then
                _RE = New RE.ReportExecutionService
                _RE.Credentials = Net.CredentialCache.DefaultCredentials
                _RE.Url = _url & "/" & "ReportExecution2005.asmx"
            End If
            Return _RE
        End Get
    End Property

    ''' <summary>
    ''' Both accessors go through ndRE, so even reading the timeout creates the execution proxy,
    ''' while the catalog proxy keeps its own default timeout.
    ''' </summary>
    Property ndTimeout As Integer
        Set(value As Integer)
            ndRE.Timeout = value
        End Set
        Get
            Return ndRE.Timeout
        End Get
    End Property

    Public Function ndGetReportDefinition(reportName As String) As Byte()
        Dim ret As Byte() = Nothing
        Dim e As SoapException

        Try
            ' Expects the full catalog path of the item and returns its raw definition bytes.
            ret = ndRS.GetItemDefinition(reportName)
        Catch ex As SoapException
            e = ex
            ' The SOAP fault is replaced by a plain Exception whose message is the fault's detail
            ' XML, so callers keep the server's error text but can no longer catch SoapException.
            Throw New Exception(e.Detail.InnerXml.ToString)
        End Try

        Return ret
    End Function
    Public Function ndGetReportDefinitionXml(reportName As String) As XmlDocument
        Dim ms As MemoryStream
        Dim bVett As Byte()
        Dim xml As XmlDocument

        bVett = ndGetReportDefinition(reportName)
        ' XmlDocument.Load reads the encoding from the stream's declaration or byte order mark, so
        ' the bytes are never decoded to a string here.
        ms = New MemoryStream(bVett)
        xml = New XmlDocument
        xml.Load(ms)

        Return xml
    End Function

    Public Sub ndSaveReport(reportName As String,
                            reportDefinition As Byte(),
                            blnOverwrite As Boolean)
        Dim indFslash As Integer
        Dim name As String
        Dim path As String
        Dim ex As Exception

        Try
            'TROVA IL PATH "padre" E IL NOME "figlio" a partire da reportName
            indFslash = reportName.LastIndexOf("/")
            name = reportName.Substring(indFslash + 1)
            path = "/"
            If indFslash > 0 Then
                path = reportName.Substring(0, indFslash)
            End If

            'SAVE REPORT
            ndRS.CreateCatalogItem("Report", 'tipo del report (sempre "Report" questo procedimento)
                                   name, 'nome del report da salvare (deve essere indicato senza il path!)
                                   path, 'path in cui si trova/deve essere collocato il report
                                   blnOverwrite, 'se true sovrascrive report già presente
                                   reportDefinition,
                                   Nothing,
                                   Nothing)
        Catch ex
            ' Errors are shown in a message box and then rethrown.
            MsgBox(ex.Message)
            ' A bare Throw rethrows the same exception with its original stack trace, but only
            ' after the modal message box has been closed.
            Throw
        End Try
    End Sub

    Public Function ndRender(reportName As String,
                             Optional lstParameter As Dictionary(Of String, String) = Nothing) As Byte()
        Dim extension As String
        Dim devInfo As String
        Dim streamIDs() As String
        Dim credentials() As RE.DataSourceCredentials
        Dim execInfo As RE.ExecutionInfo
        Dim execHeader As RE.ExecutionHeader
        Dim execID As String
        Dim historyID As String
        Dim deviceInfo As String
        Dim render_bytes() As Byte
        Dim writer As XmlWriter
        Dim sb As StringBuilder
        Dim warnings() As RE.Warning
        Dim parameters() As RE.ParameterValue
        Dim showHideToggle As String
        Dim encoding As String
        Dim format As String
        Dim mimeType As String

        'inizializzazione parametri
        format = "PDF"
        historyID = Nothing

        'Prepare Render arguments
        sb = New StringBuilder(1024)
        ' The writer fills sb, so sb only holds the complete DeviceInfo XML once the writer is
        ' closed.
        writer = XmlWriter.Create(sb)

        writer.WriteStartElement("DeviceInfo")
        ' CStr(False) yields "False", so the toolbar is turned off; both DPI values are set to
        ' 300.
        writer.WriteElementString("Toolbar", CStr(False))
        writer.WriteElementString("DpiX", "300")
        writer.WriteElementString("DpiY", "300")
        ' Close ends the open DeviceInfo element and flushes the writer into sb, so it must run
        ' before sb.ToString.
        writer.Close()
        deviceInfo = sb.ToString

        'Inizializza varaibili vuote
        streamIDs = Nothing
        credentials = Nothing
        extension = ""
        warnings = Nothing
        parameters = Nothing
        showHideToggle = Nothing
        encoding = ""
        mimeType = ""
        execInfo = New RE.ExecutionInfo
        ' LoadReport fills this header with the new execution ID, and SetExecutionParameters and
        ' Render then use it to act on that same execution.
        execHeader = New RE.ExecutionHeader 'NEEDS TO COME BEFORE LOAD
        ndRE.ExecutionHeaderValue = execHeader

        ' A Nothing historyID loads the report itself rather than a history snapshot.
        execInfo = ndRE.LoadReport(reportName, historyID)
        If Not IsNothing(lstParameter) Then
            ' Keys(i) and Values(i) of one dictionary come in matching order, so they pair up by
            ' index; an empty dictionary yields a zero-length array that is still sent.
            Dim lstRE(lstParameter.Count - 1) As RE.ParameterValue
            For i = 0 To lstParameter.Count - 1
                lstRE(i) = New RE.ParameterValue
                lstRE(i).Name = lstParameter.Keys(i)
                lstRE(i).Value = lstParameter.Values(i)
            Next

            ' "en-us" is the culture the server uses to read the parameter strings, such as dates
            ' and decimal numbers.
            ndRE.SetExecutionParameters(lstRE, "en-us")
        End If
        execID = ndRE.ExecutionHeaderValue.ExecutionID

        ' The ByRef arguments receive the extension, encoding, MIME type, warnings and stream IDs,
        ' but only the rendered PDF bytes are returned.
        Return ndRE.Render(format, deviceInfo, extension, encoding, mimeType, warnings, streamIDs)
    End Function

End Class
