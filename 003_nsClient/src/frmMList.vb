''' <summary>
''' The edit form of a _list row (the Prg menu's Liste): the list's name, the code and the value.
''' </summary>
Public Class frmMList
    Inherits nsClient.frmModelloMod

    Friend WithEvents nameList As New nsControls.ndTextBox With {.Name = "nameList", .ndLblText = "Lista", .Location = New Point(5, 4), .Size = New Size(423, 20)}
    Friend WithEvents code As New nsControls.ndTextBox With {.Name = "code", .ndLblText = "Codice", .Location = New Point(5, 32), .Size = New Size(423, 20)}
    Friend WithEvents value As New nsControls.ndTextBox With {.Name = "value", .ndLblText = "Valore", .Location = New Point(5, 60), .Size = New Size(423, 20)}

    Public Sub New()
        Dim pnl As New Panel With {.Dock = DockStyle.Fill}
        pnl.Controls.AddRange({nameList, code, value})
        Me.Controls.Add(pnl)
        pnl.BringToFront()
        Me.Name = "frmMList"
        Me.Text = "Lista"
    End Sub
End Class
