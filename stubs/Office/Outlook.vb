' Stand-in for Microsoft.Office.Interop.Outlook: there is no Outlook here, so its explorer has no
' selected messages. Only the members that frmVDocumenti's drop of Outlook messages calls.
Namespace Outlook
    Public Enum OlSaveAsType
        olMSG = 3
    End Enum

    Public Class Application
        Public ReadOnly Property ActiveExplorer As New Explorer
    End Class

    Public Class Explorer
        Public ReadOnly Property Selection As New Selection
    End Class

    Public Class Selection
        Private _items As New List(Of Object)
        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Return _items(index - 1)
            End Get
        End Property
    End Class

    Public Class MailItem
        Public Property Subject As String = ""
        Public Sub SaveAs(ByVal path As String, ByVal type As OlSaveAsType)
            IO.File.WriteAllText(path, Subject)
        End Sub
    End Class
End Namespace
