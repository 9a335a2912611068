' Shows a clsParTxt file's pairs in an editable grid and writes the edits back through clsParTxt.
' The pairs are copied into a DataTable, so grid edits reach the dictionary only when Save is
' pressed. The Save button's enabled state records unsaved changes. Cell edits and row deletions
' set it, a successful save clears it, and closing asks for confirmation while it is set.
Imports clsGen = ns
Public Class frmParTxt

    Protected _ParTxt As clsGen.clsParTxt
    Protected _dt As DataTable

    Public Sub New(txtPar As clsGen.clsParTxt)

        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        _ParTxt = txtPar
        mostraParametri()
    End Sub

    Private Sub mostraParametri()
        lblFile.Text = "Nome file: " & _ParTxt.ndFileName
        ' The table's columns are named "key" and "value", and btnSalva_Click reads grid cells by
        ' these names.
        _dt = New DataTable
        _dt.Columns.Add("key", GetType(String))
        _dt.Columns.Add("value", GetType(String))

        For Each kvp As KeyValuePair(Of String, String) In _ParTxt.ndLstItem
            _dt.Rows.Add(kvp.Key, kvp.Value)
        Next

        dgv.AutoGenerateColumns = True
        dgv.DataSource = _dt

        ' Fill weights 25 and 75 give the key column a quarter of the grid width and the value
        ' column the rest.
        dgv.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgv.Columns(0).FillWeight = 25

        dgv.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgv.Columns(1).FillWeight = 75

    End Sub

    Private Sub btnSalva_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalva.Click
        Dim dgRow As DataGridViewRow

        ' The dictionary is rebuilt from the grid, skipping the new-row placeholder. The grid is
        ' read into a new dictionary first: a key left empty or repeated leaves the parameters as
        ' they were, and nothing is saved. An empty value is saved as "".
        Dim lst As New Dictionary(Of String, String)(_ParTxt.ndLstItem.Comparer)
        For Each dgRow In dgv.Rows
            If Not dgRow.IsNewRow Then
                Dim key As String = CStr(_object.nvl(dgRow.Cells("key").Value, "")).Trim
                If key = "" OrElse lst.ContainsKey(key) Then
                    MsgBox("Chiave vuota o ripetuta: """ & key & """", MsgBoxStyle.Exclamation, "Attenzione")
                    Exit Sub
                End If
                lst.Add(key, _object.nvl(dgRow.Cells("value").Value, ""))
            End If
        Next
        ' The existing dictionary is cleared and refilled instead of replaced, because clsParTxt
        ' exposes it only read-only and ndSave writes that same instance.
        _ParTxt.ndLstItem.Clear()
        For Each kvp As KeyValuePair(Of String, String) In lst
            _ParTxt.ndLstItem.Add(kvp.Key, kvp.Value)
        Next
        _ParTxt.ndSave()
        ' Disables Save and clears the warning, so closing no longer prompts.
        blnSave = False
    End Sub

    ''' <summary>
    ''' No separate field is kept: the Save button's Enabled state is the unsaved-changes flag.
    ''' </summary>
    Private Property blnSave As Boolean
        Get
            Return btnSalva.Enabled
        End Get
        Set(value As Boolean)
            If value Then
                btnSalva.Enabled = True
                lblStatus.Text = "ATTENZIONE: dati modificati ma non salvati"
            Else
                btnSalva.Enabled = False
                lblStatus.Text = ""
            End If
        End Set
    End Property

    Private Sub dgv_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellValueChanged
        blnSave = True
    End Sub

    Private Sub dgv_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgv.UserDeletedRow
        blnSave = True
    End Sub

    Private Sub frmTxtPar_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If blnSave Then
            ' DefaultButton2 makes "No" the default, and answering No cancels the close.
            If MsgBox("Uscire senza salvare?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, "Attenzione") = MsgBoxResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub

End Class
