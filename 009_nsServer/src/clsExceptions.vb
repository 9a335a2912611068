Imports System
Imports System.Runtime.Serialization
Imports System.Security.Permissions


''' <summary>
''' Eccezione che non viene inviata presso il client ma causa un riavvio del server
''' </summary>
<Serializable> _
Public Class clsServerRestartedException
    Inherits clsCustomException

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal ex As Exception)
        MyBase.New(message, ex)
    End Sub

    ''' <summary>
    ''' inizioOperazioneClient uses this overload to fill the message, source, machine and type
    ''' fields directly.
    ''' </summary>
    Public Sub New(message As String, stackTrace As String, source As String, machineName As String, exceptionType As String)
        MyBase.New(message, stackTrace, source, machineName, exceptionType)
    End Sub

    ' This constructor is needed for serialization.
    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' Carries message, stack trace, source, machine name and type as its own strings, so they survive
''' serialization to a remote caller; terminaConErrore converts other exceptions into this type
''' before throwing.
''' </summary>
<Serializable> _
Public Class clsCustomException
    Inherits ApplicationException

    Private _message As String
    Private _stackTrace As String
    Private _source As String
    Private _machineName As String
    Private _exceptionType As String

    ''' <summary>
    ''' _message stays Nothing here, and Message returns only _message, so this instance reports no
    ''' message text.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
        Me._message = message
    End Sub
    Public Sub New(ByVal message As String, ByVal ex As Exception)
        MyBase.New(message, ex)
        Me._message = message
    End Sub

    ' This constructor is needed for serialization.
    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
        ' These keys must match the names written by GetObjectData; GetString fails if a key is
        ' missing.
        _message = info.GetString("_message")
        _stackTrace = info.GetString("_stackTrace")
        _source = info.GetString("_source")
        _machineName = info.GetString("_machineName")
        _exceptionType = info.GetString("_exceptionType")
    End Sub

    ''' <summary>
    ''' The base parameterless constructor runs implicitly, so every value shown by the overridden
    ''' properties comes from these fields.
    ''' </summary>
    Public Sub New(message As String, stackTrace As String, source As String, machineName As String, exceptionType As String)
        Me._message = message
        Me._stackTrace = stackTrace
        Me._source = source
        Me._machineName = machineName
        Me._exceptionType = exceptionType
    End Sub

    Public Sub setMessage(message As String)
        Me._message = message
    End Sub

    Public Overrides ReadOnly Property StackTrace() As String
        Get
            ' A trace captured elsewhere, for example on the server, wins; with none supplied, the
            ' runtime's own trace for this instance is used.
            Return If(_stackTrace, MyBase.StackTrace)
        End Get
    End Property

    Public Overrides Property Source() As String
        Get
            ' Returns only _source, so Source is Nothing unless it came from the five-argument
            ' constructor or this setter.
            Return _source
        End Get
        Set
            _source = Value
        End Set
    End Property

    Public Overrides ReadOnly Property Message() As String
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property machineName() As String
        Get
            Return _machineName
        End Get
    End Property

    Public ReadOnly Property exceptionType() As String
        Get
            Return _exceptionType
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Builds four blank-line-separated sections, for example "Source:", then "SRV1 (app)",
        ' then the type, message and trace.
        Dim res As String = "Source: " & vbCrLf & machineName & " (" & Source & ")" & vbCrLf & vbCrLf
        res &= "Exception type: " & vbCrLf & exceptionType & vbCrLf & vbCrLf
        res &= "Message:" & vbCrLf & Message & vbCrLf & vbCrLf
        res &= "Stack trace:" & vbCrLf & StackTrace

        Return res
    End Function


    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        info.AddValue("_message", _message)
        info.AddValue("_stackTrace", _stackTrace)
        info.AddValue("_source", _source)
        info.AddValue("_machineName", _machineName)
        info.AddValue("_exceptionType", _exceptionType)

        ' The base call comes after the custom values and adds the standard exception entries to
        ' the same info.
        MyBase.GetObjectData(info, context)
    End Sub

End Class
