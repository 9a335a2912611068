''' <summary>
''' The program's name, version and maker.
''' </summary>
Public Class frmAbout
    Inherits Form

    Public Sub New(ByVal company As String)
        Dim asm = Reflection.Assembly.GetEntryAssembly()
        ' When GetEntryAssembly returns Nothing only the company is shown; otherwise the name,
        ' "Versione" and the version, a blank line and then the company.
        Dim lbl As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
            .Text = If(IsNothing(asm), "", asm.GetName.Name & vbCrLf & "Versione " & asm.GetName.Version.ToString & vbCrLf & vbCrLf) & company}
        Dim btn As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
        Me.Controls.Add(lbl)
        ' The button is added after the label, so it docks at the bottom first and the Fill label
        ' takes only the space above it.
        Me.Controls.Add(btn)
        ' Enter presses OK, whose DialogResult closes the form when it is shown as a dialog.
        Me.AcceptButton = btn
        Me.Text = "Informazioni"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(320, 160)
    End Sub
End Class
