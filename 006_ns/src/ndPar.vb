''' <summary>
''' Wraps ns.clsParTxt, ns.clsParMdb and ns.frmParTxt in a module as subclasses, with constructors
''' that pass their arguments straight to the base classes.
''' </summary>
Public Module ndPar
    Public Class clsParTxt : Inherits ns.clsParTxt

    End Class

    Public Class clsParMdb : Inherits ns.clsParMdb

        Public Sub New(fileName As String)
            MyBase.New(fileName)
        End Sub


        Public Sub New(fileName As String, cnString As String)
            MyBase.New(fileName, cnString)
        End Sub



    End Class
    Public Class frmParTxt : Inherits ns.frmParTxt
        Public Sub New(txtPar As ns.clsParTxt)
            MyBase.New(txtPar)
        End Sub
    End Class
End Module
