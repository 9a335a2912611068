' The entry point hands the arguments and this assembly to start. The module also defines this
' project's subclasses of clsApp and clsUserInfo, with clsUserInfo adding idAziende. It holds the
' shared app field that clsOpStandard fills in at startup.
Imports ns
Imports nsServer

Module modAvvio

    Public app As clsApp

    Public Sub main(args() As String)
        start(args, GetType(modAvvio).Assembly)
    End Sub

    Public Class clsUserInfo
        Inherits nsServer.clsUserInfo

        Public idAziende As Long
    End Class

    Public Class clsApp
        Inherits nsServer.clsApp

        ''' <summary>
        ''' Shadows the base indexer so that callers receive the project's clsUserInfo, with
        ''' idAziende, instead of the base type.
        ''' </summary>
        Default Public Shadows Property ndUser(ByVal ticket As nsServer.clsTicket) As clsUserInfo
            Get
                Return lstUser(ticket)
            End Get
            Set(ByVal value As clsUserInfo)
                lstUser(ticket) = value
            End Set
        End Property

        Public offline As Boolean = False

    End Class


End Module
