''' <summary>
''' Declares two shared byte arrays of 20 and 32 elements and a 16-character array.
''' </summary>
Module costanti

    Public k2() As Byte = New Byte(19) {}
    Public i2() As Byte = New Byte(31) {}
    Public caratteriFacili As Char() = {"1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "C", "E", "F", "W", "K", "X"}

End Module
