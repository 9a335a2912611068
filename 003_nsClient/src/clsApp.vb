Imports nsCheckDB

''' <summary>
''' The client application: command line, folder, config, local databases, the logged user, the
''' document manager, the layout settings, the form manager and the message box.
''' </summary>
Public Class clsApp
    ''' <summary>
    ''' Argument i of the command line (0 is the program), "" when it was not passed.
    ''' </summary>
    Default Public ReadOnly Property item(ByVal i As Integer) As String
        Get
            Dim args() As String = Environment.GetCommandLineArgs()
            If i < args.Length Then Return args(i)
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' The file name of the program.
    ''' </summary>
    Public ReadOnly Property name As String
        Get
            Return IO.Path.GetFileName(Environment.GetCommandLineArgs()(0))
        End Get
    End Property

    ''' <summary>
    ''' The folder of the program, where its config, db.mdb, Settings.mdb and modelli are.
    ''' </summary>
    Public ReadOnly Property path As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    Public config As New ns.clsParTxt
    Public mdb As ns.nsDB.clsMdbDb
    Public Property user As clsUserInfo
    Public Property doc As clsDocGest
    Public settings As nsControls.iSettingsGest
    Public frm As New clsFormGest
    Public ndTcp As ns.clsTcpClient(Of Integer)

    Public Function msgBox(ByVal msg As String, Optional ByVal tipo As enMsgType = enMsgType.informazione, Optional ByVal buttons As enMsgButton = enMsgButton.Ok) As clsMsgBoxRis
        Return fnShow(New frmMessageBox(msg, tipo, buttons))
    End Function

    Public Function msgBox(ByVal msg As String, ByVal dettagli As String, ByVal tipo As enMsgType, Optional ByVal buttons As enMsgButton = enMsgButton.Ok) As clsMsgBoxRis
        Return fnShow(New frmMessageBox(msg, dettagli, tipo, buttons))
    End Function

    Private Function fnShow(ByVal frm As frmMessageBox) As clsMsgBoxRis
        frm.ShowDialog()
        Return frm.ndRis
    End Function
End Class
