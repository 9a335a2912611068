' Global state shared by the program: the app instance, a local database, a ZENLEVIO.clsFP object
' and a fixed folder constant.
Imports ZENLEVIO
Imports nsDB
Imports nsClient
Module modAvvio

    Public Const clientiFolder As String = "D:\valdaNix\Materiale Cliente"
    Public ROFP As ZENLEVIO.clsFP

    Public app As clsApp
    Public dbLocal As clsSqlDb_Client

End Module
