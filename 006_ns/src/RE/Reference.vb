' Declares one enum and a set of event-handler delegates used with asynchronous calls whose XML
' types belong to the Reporting Services schema namespace. XmlSerializer reads and writes the enum
' through its member names. Each delegate fixes the signature a completion handler must have: the
' sender plus an arguments object for that operation. Most operations get an arguments class named
' after them, while LogonUser and Logoff use the base AsyncCompletedEventArgs. Option Strict Off
' allows late binding and implicit narrowing anywhere in the file.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RE
    
    ''' <summary>
    ''' XmlTypeAttribute binds the enum to the service's schema namespace, and XmlSerializer writes
    ''' members by name. The numbers behind them never travel in the XML; by declaration order they
    ''' are Boolean = 0, DateTime = 1, Integer = 2, Float = 3 and String = 4. Reordering members
    ''' therefore keeps the XML the same but changes any value cast to Integer.
    ''' SerializableAttribute also lets runtime serializers handle the type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices"),  _
     System.SerializableAttribute()>  _
    Public Enum ParameterTypeEnum
        
        ''' <summary>
        ''' The brackets only escape the VB keyword, so the member's name, and with it its XML text,
        ''' is plain Boolean.
        ''' </summary>
        [Boolean]
        
        DateTime
        
        ''' <summary>
        ''' Bracketed because Integer is a VB keyword; cast to Integer, this member gives 2.
        ''' </summary>
        [Integer]
        
        Float
        
        ''' <summary>
        ''' If a response holds text that matches none of these five names, XmlSerializer fails
        ''' while deserializing.
        ''' </summary>
        [String]
    End Enum
    
    ''' <summary>
    ''' Any method taking an Object and a RenderCompletedEventArgs, in that order, can be attached
    ''' to the matching completion event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub RenderCompletedEventHandler(ByVal sender As Object, ByVal e As RenderCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub RenderStreamCompletedEventHandler(ByVal sender As Object, ByVal e As RenderStreamCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub ListRenderingExtensionsCompletedEventHandler(ByVal sender As Object, ByVal e As ListRenderingExtensionsCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub LoadReportDefinitionCompletedEventHandler(ByVal sender As Object, ByVal e As LoadReportDefinitionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub SetExecutionParametersCompletedEventHandler(ByVal sender As Object, ByVal e As SetExecutionParametersCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub SetExecutionCredentialsCompletedEventHandler(ByVal sender As Object, ByVal e As SetExecutionCredentialsCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub ResetExecutionCompletedEventHandler(ByVal sender As Object, ByVal e As ResetExecutionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub GetExecutionInfoCompletedEventHandler(ByVal sender As Object, ByVal e As GetExecutionInfoCompletedEventArgs)
    
    ''' <summary>
    ''' This is the handler shape for LoadReport only; LoadReport2 further down has its own delegate
    ''' and its own arguments type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub LoadReportCompletedEventHandler(ByVal sender As Object, ByVal e As LoadReportCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub LoadDrillthroughTargetCompletedEventHandler(ByVal sender As Object, ByVal e As LoadDrillthroughTargetCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub GetDocumentMapCompletedEventHandler(ByVal sender As Object, ByVal e As GetDocumentMapCompletedEventArgs)
    
    ''' <summary>
    ''' ListSecureMethods has an arguments class named after it, like most operations here and
    ''' unlike LogonUser and Logoff below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub ListSecureMethodsCompletedEventHandler(ByVal sender As Object, ByVal e As ListSecureMethodsCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub FindStringCompletedEventHandler(ByVal sender As Object, ByVal e As FindStringCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub NavigateDocumentMapCompletedEventHandler(ByVal sender As Object, ByVal e As NavigateDocumentMapCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub NavigateBookmarkCompletedEventHandler(ByVal sender As Object, ByVal e As NavigateBookmarkCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub GetRenderResourceCompletedEventHandler(ByVal sender As Object, ByVal e As GetRenderResourceCompletedEventArgs)
    
    ''' <summary>
    ''' LogonUser completion uses the base AsyncCompletedEventArgs, so a handler sees only Error,
    ''' Cancelled and UserState and gets no result value; Logoff below does the same.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub LogonUserCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub LogoffCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Render2 gets its own delegate and arguments type rather than reusing Render's, and every
    ''' operation ending in 2 from here through Sort2 follows the same split.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub Render2CompletedEventHandler(ByVal sender As Object, ByVal e As Render2CompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub LoadReportDefinition2CompletedEventHandler(ByVal sender As Object, ByVal e As LoadReportDefinition2CompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub SetExecutionParameters2CompletedEventHandler(ByVal sender As Object, ByVal e As SetExecutionParameters2CompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub SetExecutionCredentials2CompletedEventHandler(ByVal sender As Object, ByVal e As SetExecutionCredentials2CompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub ResetExecution2CompletedEventHandler(ByVal sender As Object, ByVal e As ResetExecution2CompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub GetExecutionInfo2CompletedEventHandler(ByVal sender As Object, ByVal e As GetExecutionInfo2CompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub LoadReport2CompletedEventHandler(ByVal sender As Object, ByVal e As LoadReport2CompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub LoadDrillthroughTarget2CompletedEventHandler(ByVal sender As Object, ByVal e As LoadDrillthroughTarget2CompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub ToggleItemCompletedEventHandler(ByVal sender As Object, ByVal e As ToggleItemCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub SortCompletedEventHandler(ByVal sender As Object, ByVal e As SortCompletedEventArgs)
    
    ''' <summary>
    ''' Sort2 is the last delegate. Code that moves from calling Sort to calling Sort2 also changes
    ''' the arguments type its handler receives, from SortCompletedEventArgs to
    ''' Sort2CompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038")>  _
    Public Delegate Sub Sort2CompletedEventHandler(ByVal sender As Object, ByVal e As Sort2CompletedEventArgs)
    
End Namespace
