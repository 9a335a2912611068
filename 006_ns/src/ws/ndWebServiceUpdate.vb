' Client proxy that calls ten SOAP operations of a remote web service over HTTP, leaving
' serialization and transport to the SoapHttpClientProtocol base class. Each operation can be
' called three ways: a blocking method built on Invoke, a Begin/End pair built on BeginInvoke and
' EndInvoke, and an event-based Async method built on InvokeAsync that later raises a matching
' Completed event. Only the Async path uses the per-operation callback fields and events. Each
' callback field is filled on first use and then reused by later calls on the same instance.
' Callers must pass the IAsyncResult from a Begin method to the End method of the same operation,
' and can change Url before any call to reach another endpoint.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ws

    ''' <summary>
    ''' The binding name must match the binding the service describes. DebuggerStepThrough makes the
    ''' debugger step over these members instead of into them. DesignerCategory "code" keeps
    ''' designers from opening the class as a component surface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ndWebServiceUpdateSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class ndWebServiceUpdate
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Delegate handed to InvokeAsync for ndConnetti. It stays Nothing until ndConnettiAsync
        ''' first runs, and that same instance is reused afterwards. The nine fields below follow
        ''' the same rule for their own operations.
        ''' </summary>
        Private ndConnettiOperationCompleted As System.Threading.SendOrPostCallback

        Private ndGetLicenzaOperationCompleted As System.Threading.SendOrPostCallback

        Private ndGetVersionOperationCompleted As System.Threading.SendOrPostCallback

        Private ndGetVersionTempOperationCompleted As System.Threading.SendOrPostCallback

        Private ndSetNewVersionOperationCompleted As System.Threading.SendOrPostCallback

        Private ndGetUpdateHashOperationCompleted As System.Threading.SendOrPostCallback

        Private ndGetUpdateFileOperationCompleted As System.Threading.SendOrPostCallback

        Private ndGetFilesHashOperationCompleted As System.Threading.SendOrPostCallback

        Private ndGetFileOperationCompleted As System.Threading.SendOrPostCallback

        Private ndSendFileOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Only the endpoint is set here; timeouts, credentials and proxy settings keep the base
        ''' class defaults unless the caller changes them.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Url is an ordinary settable property, so a caller can point this instance at another
            ' server before starting a call.
            Me.Url = "http://update.example/ndWebServiceUpdate.asmx"
        End Sub

        ''' <summary>
        ''' Raised only for calls started through ndConnettiAsync; the blocking and Begin/End forms
        ''' never raise it. The nine events below behave the same way for their own operations.
        ''' </summary>
        Public Event ndConnettiCompleted As ndConnettiCompletedEventHandler

        Public Event ndGetLicenzaCompleted As ndGetLicenzaCompletedEventHandler

        Public Event ndGetVersionCompleted As ndGetVersionCompletedEventHandler

        Public Event ndGetVersionTempCompleted As ndGetVersionTempCompletedEventHandler

        Public Event ndSetNewVersionCompleted As ndSetNewVersionCompletedEventHandler

        Public Event ndGetUpdateHashCompleted As ndGetUpdateHashCompletedEventHandler

        Public Event ndGetUpdateFileCompleted As ndGetUpdateFileCompletedEventHandler

        Public Event ndGetFilesHashCompleted As ndGetFilesHashCompletedEventHandler

        Public Event ndGetFileCompleted As ndGetFileCompletedEventHandler

        Public Event ndSendFileCompleted As ndSendFileCompletedEventHandler

        ''' <summary>
        ''' Document/literal with Wrapped parameters: the request body is one element named after
        ''' the operation, with one child element per parameter named after that parameter, so
        ''' renaming a parameter changes what is sent. The first argument is the SOAPAction value
        ''' the server dispatches on.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ndConnetti", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ndConnetti() As Boolean
            ' Invoke finds this method's metadata by the name string, so the string must stay
            ' equal to the method name. New Object(-1) {} is a zero-length array because the
            ' operation takes no arguments. The returned array holds the return value at index 0.
            Dim results() As Object = Me.Invoke("ndConnetti", New Object(-1) {})
            ' Faults and transport errors throw from Invoke, so this cast runs only after a normal
            ' response; CType unboxes the deserialized Boolean.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Starts the request and returns at once. callback runs when the response arrives, and
        ''' asyncState comes back through IAsyncResult.AsyncState. EndndConnetti must still be
        ''' called with the returned IAsyncResult to obtain the value.
        ''' </summary>
        Public Function BeginndConnetti(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ndConnetti", New Object(-1) {}, callback, asyncState)
        End Function

        Public Function EndndConnetti(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' EndInvoke waits if the call has not finished and rethrows any fault or transport
            ' error, so failures of the asynchronous call surface here and not in BeginndConnetti.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Passes Nothing as userState, so ndConnettiCompleted handlers receive Nothing in
        ''' UserState and cannot tell overlapping calls apart.
        ''' </summary>
        Public Overloads Sub ndConnettiAsync()
            Me.ndConnettiAsync(Nothing)
        End Sub

        Public Overloads Sub ndConnettiAsync(ByVal userState As Object)
            ' The delegate is created once and reused, so repeated calls do not allocate a new one
            ' each time.
            If (Me.ndConnettiOperationCompleted Is Nothing) Then
                Me.ndConnettiOperationCompleted = AddressOf Me.OnndConnettiOperationCompleted
            End If
            ' userState is returned in the Completed event, and CancelAsync uses it to find this
            ' pending call. The base class captures the current synchronization context here and
            ' posts the completion through it, so in a UI application
            ' OnndConnettiOperationCompleted runs on the thread that started the call.
            Me.InvokeAsync("ndConnetti", New Object(-1) {}, Me.ndConnettiOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Receives InvokeCompletedEventArgs typed as Object, because SendOrPostCallback takes a
        ''' single Object argument.
        ''' </summary>
        Private Sub OnndConnettiOperationCompleted(ByVal arg As Object)
            ' ndConnettiCompletedEvent is the hidden delegate field that Visual Basic declares for
            ' the ndConnettiCompleted event. When no handler is attached, the outcome, including
            ' any error, is dropped without notice.
            If (Not (Me.ndConnettiCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState pass through unchanged, so the server's
                ' return value stays at Results(0) for the typed event arguments.
                RaiseEvent ndConnettiCompleted(Me, New ndConnettiCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same wiring as ndConnetti, but with two arguments. The base64Binary attributes carry par
        ''' and the returned Byte() as base64 text, which grows by a third: 30 bytes become 40
        ''' characters on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ndGetLicenza", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ndGetLicenza(ByVal software As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal par() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Invoke pairs values with parameters by position, so this array must list software
            ' first and par second, as the signature does.
            Dim results() As Object = Me.Invoke("ndGetLicenza", New Object() {software, par})
            Return CType(results(0),Byte())
        End Function

        ''' <summary>
        ''' Takes the same arguments as ndGetLicenza plus callback and asyncState; the object array
        ''' keeps the same order as the blocking form.
        ''' </summary>
        Public Function BeginndGetLicenza(ByVal software As String, ByVal par() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ndGetLicenza", New Object() {software, par}, callback, asyncState)
        End Function

        Public Function EndndGetLicenza(ByVal asyncResult As System.IAsyncResult) As Byte()
            ' Throws here if the call failed, and returns the Byte() from index 0 otherwise.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub ndGetLicenzaAsync(ByVal software As String, ByVal par() As Byte)
            Me.ndGetLicenzaAsync(software, par, Nothing)
        End Sub

        ''' <summary>
        ''' ndGetLicenzaOperationCompleted is created on the first call and reused afterwards, as
        ''' for ndConnetti.
        ''' </summary>
        Public Overloads Sub ndGetLicenzaAsync(ByVal software As String, ByVal par() As Byte, ByVal userState As Object)
            If (Me.ndGetLicenzaOperationCompleted Is Nothing) Then
                Me.ndGetLicenzaOperationCompleted = AddressOf Me.OnndGetLicenzaOperationCompleted
            End If
            Me.InvokeAsync("ndGetLicenza", New Object() {software, par}, Me.ndGetLicenzaOperationCompleted, userState)
        End Sub

        Private Sub OnndGetLicenzaOperationCompleted(ByVal arg As Object)
            ' Handlers attach through ndGetLicenzaCompleted; without one, the completed call is
            ' ignored.
            If (Not (Me.ndGetLicenzaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ndGetLicenzaCompleted(Me, New ndGetLicenzaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Returns an Integer. Invoke throws on a fault, so any returned number comes from a normal
        ''' server reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ndGetVersion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ndGetVersion(ByVal software As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal par() As Byte) As Integer
            Dim results() As Object = Me.Invoke("ndGetVersion", New Object() {software, par})
            ' CType unboxes the Integer; this proxy does not check the number's range or meaning.
            Return CType(results(0),Integer)
        End Function

        Public Function BeginndGetVersion(ByVal software As String, ByVal par() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ndGetVersion", New Object() {software, par}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Must receive the IAsyncResult returned by BeginndGetVersion, not one from another
        ''' operation's Begin method.
        ''' </summary>
        Public Function EndndGetVersion(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function

        Public Overloads Sub ndGetVersionAsync(ByVal software As String, ByVal par() As Byte)
            Me.ndGetVersionAsync(software, par, Nothing)
        End Sub

        ''' <summary>
        ''' Each overlapping call should get its own userState object so that handlers and
        ''' CancelAsync can tell the calls apart.
        ''' </summary>
        Public Overloads Sub ndGetVersionAsync(ByVal software As String, ByVal par() As Byte, ByVal userState As Object)
            If (Me.ndGetVersionOperationCompleted Is Nothing) Then
                Me.ndGetVersionOperationCompleted = AddressOf Me.OnndGetVersionOperationCompleted
            End If
            Me.InvokeAsync("ndGetVersion", New Object() {software, par}, Me.ndGetVersionOperationCompleted, userState)
        End Sub

        Private Sub OnndGetVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.ndGetVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ndGetVersionCompleted(Me, New ndGetVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Unlike ndGetVersion, this operation sends only software and no par, so its wrapped
        ''' request holds a single child element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ndGetVersionTemp", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ndGetVersionTemp(ByVal software As String) As Integer
            ' A one-element array matching the single parameter; adding a parameter to the
            ' signature requires adding it here, in the Begin method and in the Async method, all
            ' in the same order.
            Dim results() As Object = Me.Invoke("ndGetVersionTemp", New Object() {software})
            Return CType(results(0),Integer)
        End Function

        Public Function BeginndGetVersionTemp(ByVal software As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ndGetVersionTemp", New Object() {software}, callback, asyncState)
        End Function

        Public Function EndndGetVersionTemp(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function

        Public Overloads Sub ndGetVersionTempAsync(ByVal software As String)
            Me.ndGetVersionTempAsync(software, Nothing)
        End Sub

        ''' <summary>
        ''' Keeps the same argument order as ndGetVersionTemp, with userState passed separately to
        ''' InvokeAsync.
        ''' </summary>
        Public Overloads Sub ndGetVersionTempAsync(ByVal software As String, ByVal userState As Object)
            If (Me.ndGetVersionTempOperationCompleted Is Nothing) Then
                Me.ndGetVersionTempOperationCompleted = AddressOf Me.OnndGetVersionTempOperationCompleted
            End If
            Me.InvokeAsync("ndGetVersionTemp", New Object() {software}, Me.ndGetVersionTempOperationCompleted, userState)
        End Sub

        Private Sub OnndGetVersionTempOperationCompleted(ByVal arg As Object)
            If (Not (Me.ndGetVersionTempCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ndGetVersionTempCompleted(Me, New ndGetVersionTempCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends software and par and returns the server's Integer. A failed call throws before any
        ''' value is returned, so callers can tell a fault from any Integer the server sends.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ndSetNewVersion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ndSetNewVersion(ByVal software As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal par() As Byte) As Integer
            Dim results() As Object = Me.Invoke("ndSetNewVersion", New Object() {software, par})
            Return CType(results(0),Integer)
        End Function

        Public Function BeginndSetNewVersion(ByVal software As String, ByVal par() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ndSetNewVersion", New Object() {software, par}, callback, asyncState)
        End Function

        ''' <summary>
        ''' As with the other End methods, errors of the asynchronous call are rethrown here.
        ''' </summary>
        Public Function EndndSetNewVersion(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function

        Public Overloads Sub ndSetNewVersionAsync(ByVal software As String, ByVal par() As Byte)
            Me.ndSetNewVersionAsync(software, par, Nothing)
        End Sub

        Public Overloads Sub ndSetNewVersionAsync(ByVal software As String, ByVal par() As Byte, ByVal userState As Object)
            If (Me.ndSetNewVersionOperationCompleted Is Nothing) Then
                Me.ndSetNewVersionOperationCompleted = AddressOf Me.OnndSetNewVersionOperationCompleted
            End If
            Me.InvokeAsync("ndSetNewVersion", New Object() {software, par}, Me.ndSetNewVersionOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs on the captured synchronization context and forwards the outcome to
        ''' ndSetNewVersionCompleted handlers, if any are attached.
        ''' </summary>
        Private Sub OnndSetNewVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.ndSetNewVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ndSetNewVersionCompleted(Me, New ndSetNewVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Returns a Byte() decoded from base64 in the response. The whole array is held in memory
        ''' once decoding finishes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ndGetUpdateHash", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ndGetUpdateHash(ByVal software As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal par() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' software and par are sent in signature order; the same order is repeated in
            ' BeginndGetUpdateHash and ndGetUpdateHashAsync.
            Dim results() As Object = Me.Invoke("ndGetUpdateHash", New Object() {software, par})
            Return CType(results(0),Byte())
        End Function

        Public Function BeginndGetUpdateHash(ByVal software As String, ByVal par() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ndGetUpdateHash", New Object() {software, par}, callback, asyncState)
        End Function

        Public Function EndndGetUpdateHash(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub ndGetUpdateHashAsync(ByVal software As String, ByVal par() As Byte)
            Me.ndGetUpdateHashAsync(software, par, Nothing)
        End Sub

        ''' <summary>
        ''' Lazily binds OnndGetUpdateHashOperationCompleted, then starts the request without
        ''' blocking the caller.
        ''' </summary>
        Public Overloads Sub ndGetUpdateHashAsync(ByVal software As String, ByVal par() As Byte, ByVal userState As Object)
            If (Me.ndGetUpdateHashOperationCompleted Is Nothing) Then
                Me.ndGetUpdateHashOperationCompleted = AddressOf Me.OnndGetUpdateHashOperationCompleted
            End If
            Me.InvokeAsync("ndGetUpdateHash", New Object() {software, par}, Me.ndGetUpdateHashOperationCompleted, userState)
        End Sub

        Private Sub OnndGetUpdateHashOperationCompleted(ByVal arg As Object)
            If (Not (Me.ndGetUpdateHashCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ndGetUpdateHashCompleted(Me, New ndGetUpdateHashCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The response array arrives base64-encoded in a single XML element, so a 3 MB result
        ''' travels as about 4 MB of text and is decoded in full before this method returns.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ndGetUpdateFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ndGetUpdateFile(ByVal software As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal par() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("ndGetUpdateFile", New Object() {software, par})
            Return CType(results(0),Byte())
        End Function

        Public Function BeginndGetUpdateFile(ByVal software As String, ByVal par() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ndGetUpdateFile", New Object() {software, par}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Waits for and returns the Byte() from the matching BeginndGetUpdateFile call, or
        ''' rethrows its failure.
        ''' </summary>
        Public Function EndndGetUpdateFile(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub ndGetUpdateFileAsync(ByVal software As String, ByVal par() As Byte)
            Me.ndGetUpdateFileAsync(software, par, Nothing)
        End Sub

        Public Overloads Sub ndGetUpdateFileAsync(ByVal software As String, ByVal par() As Byte, ByVal userState As Object)
            If (Me.ndGetUpdateFileOperationCompleted Is Nothing) Then
                Me.ndGetUpdateFileOperationCompleted = AddressOf Me.OnndGetUpdateFileOperationCompleted
            End If
            Me.InvokeAsync("ndGetUpdateFile", New Object() {software, par}, Me.ndGetUpdateFileOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' The Results array given to ndGetUpdateFileCompletedEventArgs holds the Byte() at index
        ''' 0, as in the blocking form.
        ''' </summary>
        Private Sub OnndGetUpdateFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.ndGetUpdateFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ndGetUpdateFileCompleted(Me, New ndGetUpdateFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same two arguments and Byte() result as ndGetUpdateHash, but dispatched to a different
        ''' SOAPAction.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ndGetFilesHash", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ndGetFilesHash(ByVal software As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal par() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("ndGetFilesHash", New Object() {software, par})
            Return CType(results(0),Byte())
        End Function

        Public Function BeginndGetFilesHash(ByVal software As String, ByVal par() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ndGetFilesHash", New Object() {software, par}, callback, asyncState)
        End Function

        Public Function EndndGetFilesHash(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub ndGetFilesHashAsync(ByVal software As String, ByVal par() As Byte)
            Me.ndGetFilesHashAsync(software, par, Nothing)
        End Sub

        ''' <summary>
        ''' The same delegate instance serves every concurrent ndGetFilesHashAsync call; userState
        ''' is what tells their completions apart.
        ''' </summary>
        Public Overloads Sub ndGetFilesHashAsync(ByVal software As String, ByVal par() As Byte, ByVal userState As Object)
            If (Me.ndGetFilesHashOperationCompleted Is Nothing) Then
                Me.ndGetFilesHashOperationCompleted = AddressOf Me.OnndGetFilesHashOperationCompleted
            End If
            Me.InvokeAsync("ndGetFilesHash", New Object() {software, par}, Me.ndGetFilesHashOperationCompleted, userState)
        End Sub

        Private Sub OnndGetFilesHashOperationCompleted(ByVal arg As Object)
            If (Not (Me.ndGetFilesHashCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ndGetFilesHashCompleted(Me, New ndGetFilesHashCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes three arguments. nomefile travels as a plain XML string, so characters such as
        ''' &amp; and &lt; are escaped by the serializer rather than by the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ndGetFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ndGetFile(ByVal software As String, ByVal nomefile As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal par() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The order must stay software, nomefile, par, matching the signature and the Begin
            ' and Async forms.
            Dim results() As Object = Me.Invoke("ndGetFile", New Object() {software, nomefile, par})
            Return CType(results(0),Byte())
        End Function

        Public Function BeginndGetFile(ByVal software As String, ByVal nomefile As String, ByVal par() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ndGetFile", New Object() {software, nomefile, par}, callback, asyncState)
        End Function

        Public Function EndndGetFile(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub ndGetFileAsync(ByVal software As String, ByVal nomefile As String, ByVal par() As Byte)
            Me.ndGetFileAsync(software, nomefile, par, Nothing)
        End Sub

        ''' <summary>
        ''' The four-argument overload is the only one that creates the callback delegate; the
        ''' three-argument form funnels through it with Nothing as userState.
        ''' </summary>
        Public Overloads Sub ndGetFileAsync(ByVal software As String, ByVal nomefile As String, ByVal par() As Byte, ByVal userState As Object)
            If (Me.ndGetFileOperationCompleted Is Nothing) Then
                Me.ndGetFileOperationCompleted = AddressOf Me.OnndGetFileOperationCompleted
            End If
            Me.InvokeAsync("ndGetFile", New Object() {software, nomefile, par}, Me.ndGetFileOperationCompleted, userState)
        End Sub

        Private Sub OnndGetFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.ndGetFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ndGetFileCompleted(Me, New ndGetFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Declared as a Sub because the operation returns nothing, but it still blocks until the
        ''' server replies or the request fails. file is sent as base64, so a 3 MB file adds about 4
        ''' MB of text to the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ndSendFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ndSendFile(ByVal software As String, ByVal nomefile As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal file() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal par() As Byte)
            ' The array returned by Invoke is discarded because there is no return value; faults
            ' still throw here.
            Me.Invoke("ndSendFile", New Object() {software, nomefile, file, par})
        End Sub

        Public Function BeginndSendFile(ByVal software As String, ByVal nomefile As String, ByVal file() As Byte, ByVal par() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the upload without blocking; the whole file array is part of the argument
            ' array for the request.
            Return Me.BeginInvoke("ndSendFile", New Object() {software, nomefile, file, par}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Needed after BeginndSendFile even though no value comes back, because faults from the
        ''' upload are rethrown here.
        ''' </summary>
        Public Sub EndndSendFile(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub

        Public Overloads Sub ndSendFileAsync(ByVal software As String, ByVal nomefile As String, ByVal file() As Byte, ByVal par() As Byte)
            Me.ndSendFileAsync(software, nomefile, file, par, Nothing)
        End Sub

        ''' <summary>
        ''' Arguments are passed in signature order: software, nomefile, file, par.
        ''' </summary>
        Public Overloads Sub ndSendFileAsync(ByVal software As String, ByVal nomefile As String, ByVal file() As Byte, ByVal par() As Byte, ByVal userState As Object)
            If (Me.ndSendFileOperationCompleted Is Nothing) Then
                Me.ndSendFileOperationCompleted = AddressOf Me.OnndSendFileOperationCompleted
            End If
            Me.InvokeAsync("ndSendFile", New Object() {software, nomefile, file, par}, Me.ndSendFileOperationCompleted, userState)
        End Sub

        Private Sub OnndSendFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.ndSendFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Uses plain AsyncCompletedEventArgs because there is no result to expose;
                ' handlers can read only Error, Cancelled and UserState.
                RaiseEvent ndSendFileCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Exposes the base CancelAsync publicly with unchanged behavior. It targets the pending
        ''' InvokeAsync call registered under the given userState, so it reaches only calls started
        ''' through the Async methods.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
    End Class

End Namespace
