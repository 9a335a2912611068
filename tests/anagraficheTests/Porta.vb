''' <summary>
''' The port of the server that this test project starts (each project its own).
''' </summary>
Public Module porta
    Public Const numero As Integer = 18081
End Module
