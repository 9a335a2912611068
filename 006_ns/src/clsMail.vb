Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Net.Mail
Imports System.IO
Imports System.Windows.Forms
Imports ns.clsDbSql

''' <summary>
''' Sends mail in two ways. clsMapiMessage collects recipients and attachment paths in lists, packs
''' them into unmanaged MAPI structures, calls MAPISendMail in MAPI32.DLL, and then frees that
''' memory and empties the lists for the next message. clsMail wraps a System.Net.Mail MailMessage
''' and can serialize itself, attachment bytes included, through the binary writer and reader.
''' clsSmtpServer delivers a clsMail over SMTP. It sends directly, or, when given a database and two
''' table names, it first stores the mail and its attachments in those tables, then sends the stored
''' copy and writes the outcome back to the mail row.
''' </summary>
Public Module ndMail
#Region "clsMapiMessage classe statica"
    ''' <summary>
    ''' Holds the recipients and attachments of one pending MAPI message; every send consumes and
    ''' clears them, so they must be added again before the next send.
    ''' </summary>
    Public Class clsMapiMessage
        ''' <summary>
        ''' The values become recipClass in MapiRecipDesc: MAPI_ORIG is 0 and the others follow as
        ''' 1, 2 and 3.
        ''' </summary>
        Public Enum howTo
            MAPI_ORIG = 0
            MAPI_TO
            MAPI_CC
            MAPI_BCC
        End Enum

        ''' <summary>
        ''' Indexed by the MAPISendMail return code, so position n must hold the text for code n;
        ''' ndGetLastError relies on these 27 entries covering codes 0 to 26.
        ''' </summary>
        Private ReadOnly errors() As String = New String() {"OK [0]", "User abort [1]", "General MAPI failure [2]", "MAPI login failure [3]", "Disk full [4]", "Insufficient memory [5]", "Access denied [6]", "-unknown- [7]", "Too many sessions [8]", "Too many files were specified [9]", "Too many recipients were specified [10]", "A specified attachment was not found [11]", "Attachment open failure [12]", "Attachment write failure [13]", "Unknown recipient [14]", "Bad recipient type [15]", "No messages [16]", "Invalid message [17]", "Text too large [18]", "Invalid session [19]", "Type not supported [20]", "A recipient was specified ambiguously [21]", "Message in use [22]", "Network failure [23]", "Invalid edit fields [24]", "Invalid recipients [25]", "Not supported [26]"}

        Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' MapiMessage is a reference type, so it reaches the native function as a pointer to its
        ''' sequential layout; SendMail passes zero for both the session and the window handle.
        ''' </summary>
        Private Declare Function MAPISendMail Lib "MAPI32.DLL" (ByVal sess As IntPtr, ByVal hwnd As IntPtr, ByVal message As MapiMessage, ByVal flg As Integer, ByVal rsv As Integer) As Integer

        ''' <summary>
        ''' Filled by AddRecipient, copied to unmanaged memory by GetRecipients and emptied by
        ''' Cleanup after each send.
        ''' </summary>
        Private _recipients As New List(Of MapiRecipDesc)
        ''' <summary>
        ''' Full paths; GetAttachments derives the name shown to the recipient from each one.
        ''' </summary>
        Private _attachments As New List(Of String)
        Private _lastError As Integer = 0

        ' Add the recipient to the email.
        Public Function ndAddRecipientTo(email As String) As Boolean
            Return AddRecipient(email, howTo.MAPI_TO)
        End Function

        Public Function ndAddRecipientCC(email As String) As Boolean
            Return AddRecipient(email, howTo.MAPI_CC)
        End Function

        Public Function ndAddRecipientBCC(email As String) As Boolean
            Return AddRecipient(email, howTo.MAPI_BCC)
        End Function

        ' Add the attachment to the email.
        Public Sub ndAddAttachment(strAttachmentFileName As String)
            _attachments.Add(strAttachmentFileName)
        End Sub

        ' Send the email with a normal popup window, where the user has to 
        ' click send in that window also.
        Public Function ndSendMailPopup(strSubject As String, strBody As String) As Integer
            ' 9 is MAPI_LOGON_UI (&H1) combined with MAPI_DIALOG (&H8), so the mail client may ask
            ' for a logon and shows its compose dialog.
            Return SendMail(strSubject, strBody, 9)
        End Function

        ''' <summary>
        ''' Metodo per utenti che usano windows con utenza personale sul outlook. 
        ''' </summary>
        Public Function ndSendMailDirect(strSubject As String, strBody As String) As Integer
            ' 1 is MAPI_LOGON_UI alone: no compose dialog is shown, though a logon prompt may
            ' still appear.
            Return SendMail(strSubject, strBody, 1)
        End Function

        ' Get the last error number raised by MAPISendMail as a human-readable string value.
        Public Function ndGetLastError() As String
            ' Codes 0 to 26 have a fixed text; any larger code, e.g. 30, is formatted as "MAPI
            ' error [30]".
            If _lastError <= 26 Then
                Return errors(_lastError)
            Else
                Return "MAPI error [" & _lastError.ToString() & "]"
            End If
        End Function

        ''' <summary>
        '''  int how means: 
        ''' normal popup window where the user has to click send in that window also: 9
        ''' send the email directly, with no additional user intervention: 1
        ''' </summary>
        Private Function SendMail(strSubject As String, strBody As String, how As Integer) As Integer
            Dim msg As New MapiMessage
            msg.subject = strSubject
            msg.noteText = strBody
            ' Add recipients.
            msg.recips = GetRecipients(msg.recipCount)
            ' Add attachments.
            msg.files = GetAttachments(msg.fileCount)
            ' The recipient and attachment arrays were filled just above through ByRef counts, so
            ' recipCount and fileCount always match the unmanaged blocks that Cleanup walks
            ' afterwards.
            _lastError = MAPISendMail(New IntPtr(0), New IntPtr(0), msg, how, 0)
            ' 0 means success and 1 means the user cancelled, so only codes from 2 upward raise a
            ' message box.
            If _lastError > 1 Then
                MessageBox.Show("MAPISendMail failed! " & ndGetLastError(), "MAPISendMail")
            End If
            ' Runs whatever the result, freeing the unmanaged arrays and emptying the recipient
            ' and attachment lists.
            Cleanup(msg)
            Return _lastError
        End Function

        ''' <summary>
        ''' Always returns True. The address goes into the name field, and the recipient class comes
        ''' from the enum value; for example, MAPI_CC gives 2.
        ''' </summary>
        Private Function AddRecipient(email As String, howTo As howTo) As Boolean
            Dim recipient As New MapiRecipDesc
            recipient.recipClass = CInt(howTo)
            recipient.name = email
            _recipients.Add(recipient)

            Return True
        End Function

        ''' <summary>
        ''' Packs the recipients into one contiguous HGlobal block, one MapiRecipDesc after another
        ''' at Marshal.SizeOf intervals. With no recipients it returns IntPtr.Zero and a count of 0;
        ''' otherwise the block must be released through Cleanup.
        ''' </summary>
        Private Function GetRecipients(ByRef recipCount As Integer) As IntPtr
            recipCount = 0
            If _recipients.Count = 0 Then Return IntPtr.Zero

            Dim size As Integer = Marshal.SizeOf(GetType(MapiRecipDesc))
            ' With three recipients the block is three times the structure size.
            Dim bufPtr As IntPtr = Marshal.AllocHGlobal(_recipients.Count * size)

            Dim ptr As IntPtr
            ptr = bufPtr
            For Each mapiDesc As MapiRecipDesc In _recipients
                ' False because the target memory is fresh and holds no earlier strings to free;
                ' StructureToPtr allocates ANSI copies of the strings, which DestroyStructure
                ' releases later.
                Marshal.StructureToPtr(mapiDesc, ptr, False)
                ' Pointer arithmetic goes through Int64, so it works in both 32-bit and 64-bit
                ' processes.
                ptr = New IntPtr(ptr.ToInt64() + size)
            Next

            ' The count is set only after packing, so an empty list reports 0.
            recipCount = _recipients.Count
            Return bufPtr
        End Function

        ''' <summary>
        ''' Packs file descriptors the same way GetRecipients packs recipients. A list longer than
        ''' maxAttachments, e.g. 21 files, yields no attachments at all rather than the first 20.
        ''' </summary>
        Private Function GetAttachments(ByRef fileCount As Integer) As IntPtr
            fileCount = 0
            If _attachments Is Nothing Then Return IntPtr.Zero
            If (_attachments.Count <= 0) Or (_attachments.Count > maxAttachments) Then Return IntPtr.Zero

            Dim size As Integer = Marshal.SizeOf(GetType(MapiFileDesc))
            Dim bufPtr As IntPtr = Marshal.AllocHGlobal(_attachments.Count * size)

            Dim fileDesc As New MapiFileDesc()
            ' One descriptor object is reused for every entry; only name and path change per file,
            ' so position stays -1 for all of them.
            fileDesc.position = -1
            Dim ptr As IntPtr

            ptr = bufPtr
            For Each strAttachment As String In _attachments
                ' name is what the recipient sees; path is where MAPI reads the file.
                fileDesc.name = Path.GetFileName(strAttachment)
                fileDesc.path = strAttachment
                Marshal.StructureToPtr(fileDesc, ptr, False)
                ptr = New IntPtr(ptr.ToInt64() + size)
            Next
            fileCount = _attachments.Count
            Return bufPtr
        End Function

        ''' <summary>
        ''' Walks the same counts that GetRecipients and GetAttachments wrote into msg, so each
        ''' string allocated by StructureToPtr is freed before the block that holds it.
        ''' </summary>
        Private Sub Cleanup(ByRef msg As MapiMessage)
            ' Release unmanaged memory references for the fields in the MapiMessage
            ' and the MapiMessage itself. 
            Dim size As Integer = Marshal.SizeOf(GetType(MapiRecipDesc))
            Dim ptr As IntPtr

            If msg.recips <> IntPtr.Zero Then
                ptr = msg.recips
                Dim i As Integer
                For i = 0 To msg.recipCount - 1
                    Marshal.DestroyStructure(ptr, GetType(MapiRecipDesc))
                    ptr = New IntPtr(ptr.ToInt64() + size)
                Next
                Marshal.FreeHGlobal(msg.recips)
            End If

            If msg.files <> IntPtr.Zero Then
                ' File descriptors have a different size from recipient descriptors, so the stride
                ' is recomputed.
                size = Marshal.SizeOf(GetType(MapiFileDesc))
                ptr = msg.files
                Dim i As Integer
                For i = 0 To msg.fileCount - 1
                    Marshal.DestroyStructure(ptr, GetType(MapiFileDesc))
                    ptr = New IntPtr(ptr.ToInt64() + size)
                Next
                Marshal.FreeHGlobal(msg.files)
            End If
            ' Emptying the lists makes the object ready to collect a new message.
            _recipients.Clear()
            _attachments.Clear()
            _lastError = 0
        End Sub

        ''' <summary>
        ''' Field order and types mirror the native MapiMessage structure; reordering or retyping
        ''' them breaks the call. String fields that are left unset are passed as null pointers.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Private Class MapiMessage
            Public reserved As Integer
            Public subject As String
            Public noteText As String
            Public messageType As String
            Public dateReceived As String
            Public conversationID As String
            Public flags As Integer
            Public originator As IntPtr
            Public recipCount As Integer
            Public recips As IntPtr
            Public fileCount As Integer
            Public files As IntPtr
        End Class

        ''' <summary>
        ''' Strings are marshalled as ANSI; type stays IntPtr.Zero because it is never set.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Private Class MapiFileDesc
            Public reserved As Integer
            Public flags As Integer
            Public position As Integer
            Public path As String
            Public name As String
            Public type As IntPtr
        End Class

        ''' <summary>
        ''' The upper bound checked in GetAttachments.
        ''' </summary>
        Private Const maxAttachments As Integer = 20

        ''' <summary>
        ''' address, eIDSize and enTryID keep their defaults because AddRecipient sets only
        ''' recipClass and name.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Private Class MapiRecipDesc
            Public reserved As Integer
            Public recipClass As Integer
            Public name As String
            Public address As String
            Public eIDSize As Integer
            Public enTryID As IntPtr
        End Class
        Private Const MAPI_LOGON_UI As Integer = &H1
        Private Const MAPI_DIALOG As Integer = &H8
    End Class

#End Region


#Region "clsMail classe"
    ''' <summary>
    ''' Serializable through ISerializable: GetObjectData packs the message into one byte array
    ''' under the key "data", and the matching constructor unpacks it, so both must keep the same
    ''' field order.
    ''' </summary>
    <Serializable()> _
    Public Class clsMail
        Implements runtime.Serialization.ISerializable

        ''' <summary>
        ''' The wrapped message, exposed through ndBase for sending and for reading by
        ''' clsSmtpServer.
        ''' </summary>
        Private _mail As MailMessage

        ''' <summary>
        ''' toAddresses may hold several comma-separated addresses because MailAddressCollection.Add
        ''' parses the string; a malformed address throws FormatException.
        ''' </summary>
        Public Sub New(ByVal fromAddress As String, ByVal toAddresses As String, ByVal subject As String, ByVal body As String, Optional ByVal isBodyHtml As Boolean = False)
            MyBase.New()
            _mail = New MailMessage
            _mail.From = New MailAddress(fromAddress)
            _mail.To.Add(toAddresses)
            _mail.Subject = ndProcessSubject(subject)
            _mail.Body = body
            _mail.IsBodyHtml = isBodyHtml
        End Sub

        ''' <summary>
        ''' Here the recipient is a single address with its display name, so toAddresses must not be
        ''' a list.
        ''' </summary>
        Public Sub New(ByVal fromAddress As String, ByVal fromDisplayName As String, ByVal toAddresses As String, ByVal toDisplayName As String, ByVal subject As String, ByVal body As String, Optional ByVal isBodyHtml As Boolean = False)
            MyBase.New()
            _mail = New MailMessage
            _mail.From = New MailAddress(fromAddress, fromDisplayName)
            _mail.To.Add(New MailAddress(toAddresses, toDisplayName))
            _mail.Subject = ndProcessSubject(subject)
            _mail.Body = body
            _mail.IsBodyHtml = isBodyHtml
        End Sub

        ''' <summary>
        ''' Returns the subject unchanged; both public constructors route the subject through it.
        ''' </summary>
        Private Function ndProcessSubject(subject As String) As String
            Return subject
        End Function

        Public ReadOnly Property ndBase() As MailMessage
            Get
                Return _mail
            End Get
        End Property

        ''' <summary>
        ''' Blind-copy recipients as one string. Reading gives the collection's comma-separated
        ''' text; writing replaces every Bcc address with those parsed from the value.
        ''' MailAddressCollection.Add rejects an empty string, which is why callers test for ""
        ''' first.
        ''' </summary>
        Public Property ndCcn As String
            Get
                Return _mail.Bcc.ToString
            End Get
            Set(ByVal value As String)
                _mail.Bcc.Clear()
                _mail.Bcc.Add(value)
            End Set
        End Property

        ''' <summary>
        ''' Overload for a normal, non-inline attachment; it returns the media type typed as Object.
        ''' </summary>
        Public Function ndAddAttachment(ByVal filePath As String) As Object
            Return ndAddAttachment(filePath, False)
        End Function
        ''' <summary>
        ''' Opens the file through Attachment and overrides the media type for .pdf, .png and .jpg.
        ''' The test ignores case because the extension is upper-cased, e.g. "scan.Jpg" gives
        ''' image/jpeg. Other extensions, .jpeg included, keep the type Attachment assigned. Returns
        ''' the final media type.
        ''' </summary>
        Public Function ndAddAttachment(ByVal filePath As String, ByVal inLine As Boolean) As String
            Dim ext As String = Path.GetExtension(filePath).ToUpper
            Dim fileName As String = Path.GetFileName(filePath)
            Dim att As New Attachment(filePath)
            Select Case ext
                Case ".PDF"
                    att.ContentType.MediaType = "application/pdf"
                Case ".PNG"
                    att.ContentType.MediaType = "image/png"
                Case ".JPG"
                    att.ContentType.MediaType = "image/jpeg"
            End Select

            ' An inline attachment uses its file name as Content-ID, so an HTML body can refer to
            ' it as cid:name, e.g. cid:logo.png.
            If inLine Then
                att.ContentDisposition.Inline = True
                att.ContentDisposition.FileName = fileName
                att.ContentType.Name = fileName
                att.ContentId = fileName
            End If

            _mail.Attachments.Add(att)
            Return att.ContentType.MediaType
        End Function

        Public Property ndDeliveryNotificationOptions As DeliveryNotificationOptions
            Get
                Return _mail.DeliveryNotificationOptions
            End Get
            Set(value As DeliveryNotificationOptions)
                _mail.DeliveryNotificationOptions = value
            End Set
        End Property

        ''' <summary>
        ''' Delegates to the server, which chooses between sending directly and queuing in the
        ''' database.
        ''' </summary>
        Public Sub ndSend(ByVal smtpServer As clsSmtpServer)
            smtpServer.ndSend(Me)
        End Sub

        ''' <summary>
        ''' Reads values back in exactly the order GetObjectData writes them: body flag, sender,
        ''' recipient count and pairs, subject, body, attachment triples, then blind copies. Cc
        ''' recipients are not part of the stream. Attachments come back as memory streams, which
        ''' clsSmtpServer later writes to temporary files when queuing.
        ''' </summary>
        Public Sub New(ByVal info As runtime.Serialization.SerializationInfo, ByVal context As runtime.Serialization.StreamingContext)
            _mail = New MailMessage()

            ' Reset the property value using the GetValue method.
            Dim reader As New ndGen.clsBinaryReader(DirectCast(info.GetValue("data", GetType(Byte())), Byte()))
            Dim address As String = ""
            Dim displayName As String = ""
            Dim isBodyHtml As Boolean

            reader.ndRead(isBodyHtml)
            reader.ndRead(address)
            reader.ndRead(displayName)
            _mail.IsBodyHtml = isBodyHtml
            _mail.From = New MailAddress(address, displayName)
            Dim toCount As Integer
            reader.ndRead(toCount)
            For i As Integer = 0 To toCount - 1
                reader.ndRead(address)
                reader.ndRead(displayName)
                _mail.To.Add(New MailAddress(address, displayName))
            Next
            reader.ndRead(_mail.Subject)
            reader.ndRead(_mail.Body)

            Dim count As Integer
            reader.ndRead(count)
            For i As Integer = 0 To count - 1
                Dim fileName As String = ""
                Dim mediaType As String = ""
                reader.ndRead(fileName)
                reader.ndRead(mediaType)
                Dim bytes As Byte() = Nothing
                reader.ndRead(bytes)
                ' The stream must stay open for the life of the attachment, so it is not wrapped
                ' in Using.
                Dim fileStream As New IO.MemoryStream(bytes)
                Dim att As New Attachment(fileStream, fileName)
                att.ContentType.MediaType = mediaType
                _mail.Attachments.Add(att)
            Next
            Dim ccn As String = ""
            reader.ndRead(ccn)
            ' An empty string means no blind copies and is skipped, because assigning it to ndCcn
            ' would throw.
            If ccn <> "" Then ndCcn = ccn
        End Sub

        ''' <summary>
        ''' Builds one byte array with the binary writer and stores it as the single value "data".
        ''' </summary>
        Public Sub GetObjectData(ByVal info As runtime.Serialization.SerializationInfo, ByVal context As runtime.Serialization.StreamingContext) Implements runtime.Serialization.ISerializable.GetObjectData
            Dim writer As New ndGen.clsBinaryWriter

            writer.ndWrite(_mail.IsBodyHtml)
            writer.ndWrite(_mail.From.Address)
            writer.ndWrite(_mail.From.DisplayName)
            writer.ndWrite(_mail.To.Count)
            For i As Integer = 0 To _mail.To.Count - 1
                writer.ndWrite(_mail.To(i).Address)
                writer.ndWrite(_mail.To(i).DisplayName)
            Next
            writer.ndWrite(_mail.Subject)
            writer.ndWrite(_mail.Body)
            writer.ndWrite(_mail.Attachments.Count)
            For i As Integer = 0 To _mail.Attachments.Count - 1
                Dim att As Attachment = _mail.Attachments(i)
                writer.ndWrite(att.Name)
                writer.ndWrite(att.ContentType.MediaType)
                ' Reads the whole content stream into a buffer of its length; a 1,500-byte file,
                ' for example, gives bytes(1499). Rewinding to position 0 matters because an
                ' earlier read may have moved the stream.
                Dim bytes(CInt(att.ContentStream.Length) - 1) As Byte
                att.ContentStream.Position = 0
                att.ContentStream.Read(bytes, 0, bytes.Length)
                writer.ndWrite(bytes)
            Next
            ' Written last as a comma-separated string, which is empty when there are no blind
            ' copies.
            writer.ndWrite(ndCcn)
            info.AddValue("data", writer.ndData)
        End Sub
    End Class
#End Region

#Region "clsSmtpServer classe"
    ''' <summary>
    ''' Without a database it sends at once. With one, it queues each mail in the mail table and its
    ''' attachments in the attachment table, then sends the stored copy and records sendDate or
    ''' errorMsg on that row.
    ''' </summary>
    Public Class clsSmtpServer
        Private _smtp As SmtpClient
        Private _db As clsDbSql
        Private _tableMailName As String
        Private _tableMailAllegatiName As String

        ''' <summary>
        ''' Reads settings from cfg. smtpIp is required, smtpPort defaults to 25, smtpPwd must be
        ''' present whenever smtpUser is, and smtpUseSsl is off unless given. Values are strings
        ''' converted implicitly, e.g. "587" to 587 and "True" to True; text that does not convert
        ''' throws InvalidCastException.
        ''' </summary>
        Public Sub New(cfg As Generic.Dictionary(Of String, String))
            Dim smtpPort As Integer = 25
            Dim smtpUser As String = ""
            Dim smtpPwd As String = ""
            Dim smtpUseSsl As Boolean

            If cfg.ContainsKey("smtpPort") Then smtpPort = cfg("smtpPort")
            If cfg.ContainsKey("smtpUser") Then
                smtpUser = cfg("smtpUser")
                smtpPwd = cfg("smtpPwd")
            End If
            If cfg.ContainsKey("smtpUseSsl") Then smtpUseSsl = cfg("smtpUseSsl")

            _new(cfg("smtpIp"), smtpPort, smtpUser, smtpPwd, smtpUseSsl)
        End Sub

        ''' <summary>
        ''' Same settings, plus the database and the two table names that switch ndSend to the
        ''' queued path.
        ''' </summary>
        Public Sub New(cfg As Generic.Dictionary(Of String, String), db As clsDbSql, tableMailName As String, tableMailAllegatiName As String)
            Me.New(cfg)
            _db = db
            _tableMailName = tableMailName
            _tableMailAllegatiName = tableMailAllegatiName
        End Sub


        Public Sub New(ByVal smtpIp As String, Optional ByVal smtpPort As Integer = 25, Optional ByVal smtpUser As String = "", Optional ByVal smtpPwd As String = "", Optional ByVal smtpUseSsl As Boolean = False)
            _new(smtpIp, smtpPort, smtpUser, smtpPwd, smtpUseSsl)
        End Sub

        Public Sub New(ByVal db As clsDbSql, ByVal tableMailName As String, ByVal tableMailAllegatiName As String, ByVal smtpIp As String, Optional ByVal smtpPort As Integer = 25, Optional ByVal smtpUser As String = "", Optional ByVal smtpPwd As String = "", Optional ByVal smtpUseSsl As Boolean = False)
            _new(smtpIp, smtpPort, smtpUser, smtpPwd, smtpUseSsl)
            _db = db
            _tableMailName = tableMailName
            _tableMailAllegatiName = tableMailAllegatiName
        End Sub

        ''' <summary>
        ''' With an empty user the client uses the default credentials of the process; otherwise it
        ''' uses the given user and password. Network delivery sends straight to smtpIp on smtpPort.
        ''' </summary>
        Private Sub _new(smtpIp As String, smtpPort As String, smtpUser As String, smtpPwd As String, useSsl As Boolean)
            _smtp = New SmtpClient(smtpIp, smtpPort)
            _smtp.DeliveryMethod = SmtpDeliveryMethod.Network
            _smtp.EnableSsl = useSsl
            If smtpUser <> "" Then
                Dim cr As New NetworkCredential(smtpUser, smtpPwd)
                _smtp.UseDefaultCredentials = False
                _smtp.Credentials = cr
            Else
                _smtp.UseDefaultCredentials = True
            End If
        End Sub

        ''' <summary>
        ''' Without a database the mail is sent directly, and any SMTP exception reaches the caller.
        ''' With one, the mail row and its attachment rows are inserted in one transaction,
        ''' committed, and then sent by id.
        ''' </summary>
        Public Sub ndSend(mail As clsMail)
            If IsNothing(_db) Then
                _send(mail)
            Else
                Dim id As Long = _db.ndNewId
                Using cn As SqlClient.SqlConnection = _db.ndOpenCn
                    ' If any insert throws, the Using block disposes the connection before Commit
                    ' and the transaction is rolled back, so no partial mail is left in the
                    ' tables.
                    Dim tr = cn.BeginTransaction(IsolationLevel.RepeatableRead)
                    Dim qrMail = New clsDbSqlRowQuery(_db, tr, _tableMailName, False, New String() {"id"})
                    qrMail("id", False, False) = id
                    ' Stored as "Display <address>"; the private ndSend later passes this text
                    ' back to MailAddress, which parses that form.
                    qrMail("sender", False, False) = mail.ndBase.From.DisplayName & " <" & mail.ndBase.From.Address & ">"
                    qrMail("subject", False, False) = mail.ndBase.Subject
                    Dim to_ As String = ""
                    ' Recipients are joined with ", ", e.g. two give "A <x>, B <y>", a form
                    ' MailAddressCollection.Add can parse back.
                    For Each t As MailAddress In mail.ndBase.To
                        If to_ = "" Then
                            to_ = t.DisplayName & " <" & t.Address & ">"
                        Else
                            to_ += ", " & t.DisplayName & " <" & t.Address & ">"
                        End If
                    Next
                    qrMail("mailTo", False, False) = to_
                    qrMail("mailCcn", False, False) = mail.ndCcn.ToString
                    If mail.ndBase.IsBodyHtml Then
                        ' Stored as 20 for HTML and 10 for plain text; the reload compares the
                        ' column with html.
                        qrMail("mailType", False, False) = enMailType.html
                    Else
                        qrMail("mailType", False, False) = enMailType.text
                    End If
                    qrMail("mailBody", False, False) = mail.ndBase.Body
                    qrMail("insertDate", False, False) = Now
                    qrMail.ndExeInsert()

                    ' One row query is reused for every attachment, and each value is reassigned
                    ' before every insert. nRiga keeps the attachment's index within the message.
                    Dim qrMailAllegati = New clsDbSqlRowQuery(_db, tr, _tableMailAllegatiName, False, New String() {"id"})
                    For i = 0 To mail.ndBase.Attachments.Count - 1
                        Dim allegato = mail.ndBase.Attachments(i)
                        qrMailAllegati("id", False, False) = _db.ndNewId
                        qrMailAllegati("id_Padre", False, False) = id
                        qrMailAllegati("nRiga", False, False) = i
                        Dim fileName As String
                        ' A file-based attachment is queued by its path, so the file must still
                        ' exist when the stored mail is sent.
                        If TypeOf allegato.ContentStream Is IO.FileStream Then
                            fileName = CType(allegato.ContentStream, IO.FileStream).Name
                        Else
                            ' an attachment held in memory (as in a deserialized mail) is queued as a file of its own
                            fileName = IO.Path.Combine(IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)).FullName, IO.Path.GetFileName(allegato.Name))
                            ' CreateNew cannot clash because the directory was just created with a
                            ' random name. Copying starts at position 0, so a stream read earlier
                            ' is still copied whole.
                            Using fs As New IO.FileStream(fileName, IO.FileMode.CreateNew)
                                allegato.ContentStream.Position = 0
                                allegato.ContentStream.CopyTo(fs)
                            End Using
                        End If
                        qrMailAllegati("fileName", False, False) = fileName
                        qrMailAllegati("inLine", False, False) = allegato.ContentDisposition.Inline
                        qrMailAllegati.ndExeInsert()
                    Next
                    ' Committing before sending lets the reload in the private ndSend find the
                    ' rows.
                    tr.Commit()
                End Using
                ndSend(id)
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the mail from the stored row and its attachment rows, so what goes out is what
        ''' was queued. A send failure is not rethrown: the exception text goes into errorMsg and
        ''' sendDate stays unset. On success sendDate is written.
        ''' </summary>
        Private Sub ndSend(ByVal id As Long)
            Dim dr As DataRow = _db.ndExeDR("select * from " & _tableMailName & " where id=" & id)
            Dim mail As New clsMail(dr("sender"), dr("mailTo"), dr("subject"), dr("mailBody"), CInt(dr("mailType")) = CInt(enMailType.html))
            If _object.nvl(dr("mailCcn"), "") <> "" Then mail.ndCcn = dr("mailCcn")
            Dim dtAllegati As DataTable = _db.ndExeDT("select fileName, inLine from " & _tableMailAllegatiName & " where id_padre=" & id)
            For Each dr1 As DataRow In dtAllegati.Rows
                ' Attachments are reopened from their stored paths with their stored inline flag,
                ' and ndAddAttachment fixes the media type again.
                mail.ndAddAttachment(dr1("fileName"), dr1("inLine"))
            Next
            Try
                _send(mail)
            Catch ex As Exception
                Using cn As SqlClient.SqlConnection = _db.ndOpenCn
                    Dim tr = cn.BeginTransaction(IsolationLevel.RepeatableRead)
                    Dim qr = New clsDbSqlRowQuery(_db, tr, _tableMailName, False, New String() {"id"})
                    qr("id", False, False) = id
                    qr("errorMsg", False, False) = ex.ToString
                    qr.ndExeUpdate()
                    tr.Commit()
                End Using
                Exit Sub
            Finally
                ' Also runs after the Exit Sub in Catch, so the attachment files opened above are
                ' released in both outcomes.
                mail.ndBase.Dispose()
            End Try

            Using cn As SqlClient.SqlConnection = _db.ndOpenCn
                Dim tr = cn.BeginTransaction(IsolationLevel.RepeatableRead)
                Dim qr = New clsDbSqlRowQuery(_db, tr, _tableMailName, False, New String() {"id"})
                qr("id", False, False) = id
                qr("sendDate", False, False) = Now
                qr.ndExeUpdate()
                tr.Commit()
            End Using
        End Sub

        Private Sub _send(ByVal mail As clsMail)
            ' 240000 ms, i.e. four minutes per send.
            _smtp.Timeout = 240000
            _smtp.Send(mail.ndBase)
        End Sub

        ''' <summary>
        ''' Numeric codes stored in the mailType column.
        ''' </summary>
        Private Enum enMailType
            text = 10
            html = 20
        End Enum
    End Class
#End Region

End Module
