''' <summary>
''' Pairs a record id with the grid row that displays it.
''' </summary>
Public Class clsSelectRow
    Public id As Long
    Public row As System.Windows.Forms.DataGridViewRow
End Class
