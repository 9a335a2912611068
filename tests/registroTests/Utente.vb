Imports System.Reflection

''' <summary>
''' What a user does on the client's forms: types into fields, picks from lists, clicks, and answers the dialogs
''' and message boxes that the clicks open (these are modal, so a timer answers them while the click runs).
''' </summary>
Public Module utente
    ''' <summary>The texts of the message boxes answered by the last fnConDialoghi.</summary>
    Public messaggi As New List(Of String)
    ''' <summary>What failed in a dialog: the dialog is closed, and fnConDialoghi throws it when the click returns.</summary>
    Private errori As New List(Of Exception)

    Public Function fnCtl(Of T As Control)(frm As Control, nome As String) As T
        Return DirectCast(frm.Controls.Find(nome, True)(0), T)
    End Function

    ''' <summary>Types testo into a field; in a list field, picks the entry that starts with testo.</summary>
    Public Sub fnDigita(frm As Control, nome As String, testo As String)
        Dim c As Control = frm.Controls.Find(nome, True)(0)
        If TypeOf c Is nsControls.ndComboBox Then
            Dim cmb = c.Controls.OfType(Of ComboBox).First
            For i = 0 To cmb.Items.Count - 1
                If cmb.Items(i).ToString.StartsWith(testo) Then cmb.SelectedIndex = i : Return
            Next
            Throw New ArgumentException(testo & " not in " & nome)
        ElseIf TypeOf c Is nsControls.ndCheckBox Then
            c.Controls.OfType(Of CheckBox).First.Checked = CBool(testo)
        Else
            c.Text = testo
        End If
    End Sub

    Public Function fnUltimo(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T).LastOrDefault
    End Function

    ''' <summary>
    ''' Runs azione (a click); while it runs, each form that opens is offered to the handlers in order, and the
    ''' first handler not yet used that takes it (returns True) acts on it (through fnPoi); message boxes are read
    ''' into messaggi and answered with the next of risposte (then OK).
    ''' </summary>
    Public Sub fnConDialoghi(azione As Action, risposte As DialogResult(), ParamArray gestori() As Func(Of Form, Boolean))
        messaggi.Clear()
        errori.Clear()
        Dim visti As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim usati As New HashSet(Of Integer)
        Dim nRisposta As Integer = 0
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
                                   If visti.Contains(frm) OrElse Not frm.Visible Then Continue For
                                   visti.Add(frm)
                                   If frm.GetType.Name = "MessageBoxForm" Then
                                       Dim campo = frm.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                       messaggi.Add(If(IsNothing(campo), frm.Text, CStr(campo.GetValue(frm))))
                                       Dim r As DialogResult = If(nRisposta < risposte.Length, risposte(nRisposta), DialogResult.OK)
                                       nRisposta += 1
                                       frm.BeginInvoke(Sub() frm.DialogResult = r)
                                       Continue For
                                   ElseIf TypeOf frm Is nsCheckDB.frmMessageBox Then
                                       ' the client's own message box (app.msgBox): message and details
                                       Dim mb = DirectCast(frm, nsCheckDB.frmMessageBox)
                                       messaggi.Add(mb.ndMessage & vbLf & mb.ndDetails)
                                       fnClicca(mb, "btnOk")
                                       Continue For
                                   End If
                                   For i = 0 To gestori.Length - 1
                                       If Not usati.Contains(i) AndAlso gestori(i)(frm) Then usati.Add(i) : Exit For
                                   Next
                               Next
                           End Sub
        t.Start()
        Try
            azione()
            Application.DoEvents()
        Finally
            t.Stop()
        End Try
        If errori.Count > 0 Then Throw New Exception("in a dialog", errori(0))
    End Sub

    Public Sub fnConDialoghi(azione As Action, ParamArray gestori() As Func(Of Form, Boolean))
        fnConDialoghi(azione, New DialogResult() {}, gestori)
    End Sub

    ''' <summary>Runs azione on a dialog after the handler returns (it may open another dialog); if it fails, the dialog is closed.</summary>
    Public Function fnPoi(frm As Form, azione As Action) As Boolean
        frm.BeginInvoke(Sub()
                            Try
                                azione()
                            Catch ex As Exception
                                errori.Add(ex)
                                frm.Close()
                            End Try
                        End Sub)
        Return True
    End Function

    ''' <summary>A click on a button or toolbar item of a dialog.</summary>
    Public Function fnClicca(frm As Form, nome As String) As Boolean
        Return fnPoi(frm, Sub()
                              Dim c = frm.Controls.Find(nome, True)
                              If c.Length > 0 AndAlso TypeOf c(0) Is Button Then DirectCast(c(0), Button).PerformClick() : Return
                              fnVoce(frm, nome).PerformClick()
                          End Sub)
    End Function

    ''' <summary>A toolbar item of a form by its name (or its text, for items made without a name).</summary>
    Public Function fnVoce(frm As Form, nome As String) As ToolStripItem
        For Each ts In fnTutti(frm).OfType(Of ToolStrip)
            Dim v = fnVoce(ts.Items, nome)
            If Not IsNothing(v) Then Return v
        Next
        Throw New ArgumentException(nome)
    End Function

    Private Function fnVoce(voci As ToolStripItemCollection, nome As String) As ToolStripItem
        For Each it As ToolStripItem In voci
            If it.Name = nome OrElse it.Text = nome Then Return it
            If TypeOf it Is ToolStripDropDownItem Then
                Dim v = fnVoce(DirectCast(it, ToolStripDropDownItem).DropDownItems, nome)
                If Not IsNothing(v) Then Return v
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>The browse icon of a field (it opens a search list).</summary>
    Public Sub fnSfoglia(frm As Control, campo As String)
        fnCtl(Of Control)(frm, campo).Controls.OfType(Of Button).First.PerformClick()
    End Sub

    ''' <summary>In a search list (a dialog), the row of the record id double-clicked.</summary>
    Public Function fnScegli(frm As Form, id As Long) As Boolean
        Return fnPoi(frm, Sub()
                              fnSeleziona(frm, id)
                              Dim g = fnTutti(frm).OfType(Of DataGridView).First
                              GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(g, {New DataGridViewCellEventArgs(g.CurrentCell.ColumnIndex, g.CurrentCell.RowIndex)})
                          End Sub)
    End Function

    ''' <summary>In a list form, the row of the record id selected.</summary>
    Public Sub fnSeleziona(frm As Form, id As Long)
        Dim g = fnTutti(frm).OfType(Of DataGridView).First
        For Each r As DataGridViewRow In g.Rows
            Dim drv = TryCast(r.DataBoundItem, DataRowView)
            If Not IsNothing(drv) AndAlso CLng(drv.Row("id")) = id Then g.CurrentCell = r.Cells(g.Columns.Cast(Of DataGridViewColumn).First(Function(col) col.Visible).Index) : Return
        Next
        Throw New ArgumentException("id " & id & " not among the " & g.Rows.Count & " rows of " & frm.Name)
    End Sub

    Private Function fnTutti(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(fnTutti(x)))
    End Function
End Module
