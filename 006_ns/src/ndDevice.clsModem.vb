''' <summary>
''' Exposes modem and serial-port classes that inherit the ns versions, passing the COM port number
''' to the base modem.
''' </summary>
Public Module ndDevice
    Public Class clsModem
        Inherits ns.clsModem

        Public Sub New(portaComModem As Integer)
            MyBase.New(portaComModem)
        End Sub
    End Class

    Public Class clsRs232
        Inherits ns.clsRs232
    End Class

End Module
