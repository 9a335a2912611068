Imports System.Web.Services

''' <summary>
''' The constructor starts the service connection check on a background thread; members that need
''' the result wait for it through ndIsConnect.
''' </summary>
Public MustInherit Class clsUpdateSoftware_base
    Dim _isConnect As Boolean
    ''' <summary>
    ''' Holds the exception from a failed connection attempt; it stays Nothing when the call
    ''' succeeded.
    ''' </summary>
    Dim _isConnectException As Exception
    Dim _ws As ws.ndWebServiceUpdate
    Dim _software As String
    Dim _fullNameUpdateFile As String
    Dim _fullNameExeFile As String
    Dim _t As Threading.Thread
    Public Sub New(software As String, fullNameUpdateFile As String, fullNameExeFile As String)
        _software = software
        _fullNameUpdateFile = fullNameUpdateFile
        _fullNameExeFile = fullNameExeFile

        _ws = ndGetWebService()
        _t = New System.Threading.Thread(AddressOf ndConnetti)
        ' A background thread does not keep the process alive if the application closes before the
        ' check ends.
        _t.IsBackground = True
        _t.Start()
    End Sub
    Private Sub ndConnetti()
        Try
            _isConnect = _ws.ndConnetti()
        Catch ex As Exception
            ' Any failure of the service call counts as not connected instead of propagating.
            _isConnect = False
            _isConnectException = ex
        End Try
    End Sub
    Public ReadOnly Property ndIsConnect As Boolean
        Get
            ' Blocks until the connection thread ends; once it has finished, later reads return at
            ' once.
            _t.Join()
            Return _isConnect
        End Get
    End Property

    Public Enum enIsToUpdate
        undefined = -1

        yes = 0
        no = 1
        noConnection = 2
    End Enum
    ''' <summary>
    ''' Returns noConnection, then no when localVersion is at least the server version (local 5,
    ''' server 5 gives no), else syncs the update file by hash and returns yes, or undefined if the
    ''' download fails verification.
    ''' </summary>
    Public Function ndIsToUpdate(localVersion As Integer) As enIsToUpdate
        If Not ndIsConnect Then Return enIsToUpdate.noConnection

        Dim nuovaVersione As Integer = ndGetVersion()
        If localVersion >= nuovaVersione Then Return enIsToUpdate.no

        Dim updateHash() As Byte = _ws.ndGetUpdateHash(_software, {})
        Dim currentHash() As Byte
        If IO.File.Exists(_fullNameUpdateFile) Then
            currentHash = ndIO.ndHashSHA1(_fullNameUpdateFile)
        Else
            ' When the local update file is absent, an empty array is compared against the server
            ' hash.
            currentHash = {}
        End If

        If Not _byteArray.ndIsEqual(updateHash, currentHash) Then
            Dim updateFile() As Byte = _ws.ndGetUpdateFile(_software, {})
            Dim downloadedHash() As Byte
            Using sha As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()
                downloadedHash = sha.ComputeHash(updateFile)
            End Using
            ' The download is discarded without writing when its SHA1 differs from the hash the
            ' service reported.
            If Not _byteArray.ndIsEqual(updateHash, downloadedHash) Then Return enIsToUpdate.undefined
            ndIO.ndWriteFile(_fullNameUpdateFile, updateFile, False)
        End If

        Return enIsToUpdate.yes
    End Function
    Sub ndUpdate()
        ' Runs the update file with the software name and exe path as quoted arguments, then ends
        ' this application; the file must already be on disk, as ndIsToUpdate writes it.
        Process.Start(_fullNameUpdateFile, """" & _software & """ """ & _fullNameExeFile & """")
        Application.Exit()
    End Sub
    Function ndGetVersion() As Integer
        Return _ws.ndGetVersion(_software, {})
    End Function
    Function ndSetNewVersion() As Integer
        Return _ws.ndSetNewVersion(_software, {})
    End Function
    Function ndGetFilesHash() As Dictionary(Of String, Object)
        Dim bt() As Byte = _ws.ndGetFilesHash(_software, {})
        ' The service returns the files' hashes as a serialized byte array, turned back into a
        ' dictionary here.
        Dim out As Dictionary(Of String, Object) = _byteArray.ndDeserialize(bt)
        Return out
    End Function
    Sub ndSendFile(nomeFile As String, file() As Byte)
        _ws.ndSendFile(_software, nomeFile, file, {})
    End Sub

    ''' <summary>
    ''' Every service call in this class goes through this one proxy with its fixed Url.
    ''' </summary>
    Private Function ndGetWebService() As ws.ndWebServiceUpdate
        Dim ws As New ws.ndWebServiceUpdate
        ws.Url = "http://update.example/ndWebServiceUpdate.asmx"
        Return ws
    End Function
End Class
Public Module nd_updateSoftware
    ''' <summary>
    ''' Concrete class that adds nothing to the base beyond forwarding the constructor arguments.
    ''' </summary>
    Public Class clsUpdateSoftware
        Inherits clsUpdateSoftware_base

        Public Sub New(software As String, fullNameUpdateFile As String, fullNameExeFile As String)
            MyBase.New(software, fullNameUpdateFile, fullNameExeFile)
        End Sub
    End Class
End Module
