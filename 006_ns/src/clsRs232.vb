''' <summary>
''' The serial port device that ndDevice.clsRs232 stands on; nothing uses it yet.
''' </summary>
Public Class clsRs232
End Class
