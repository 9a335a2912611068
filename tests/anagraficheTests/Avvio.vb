Imports System.Reflection
Imports Xunit

''' <summary>
''' The client program started behind its expiry check (as in clientTests), and the helpers that a user's clicks need:
''' menu items of frmAvvio, open forms, and modal dialogs handled from a timer.
''' </summary>
Public Module avvio
    Public Function fnVoce(f As Object, nome As String) As ToolStripItem
        Return f.GetType.GetProperty(nome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(f)
    End Function

    Private sentinella As Timer
    ''' <summary>The text of every message box shown, in order.</summary>
    Public ReadOnly messaggi As New List(Of String)

    ''' <summary>Every message box is read into messaggi, logged and closed (one timer, whose handler never blocks).</summary>
    Public Sub fnSentinella()
        If Not IsNothing(sentinella) Then Return
        sentinella = New Timer With {.Interval = 100}
        AddHandler sentinella.Tick, Sub()
                                        For Each f As Form In Application.OpenForms
                                            If fnIsMsg(f) Then
                                                messaggi.Add(fnTesto(f))
                                                f.Close()
                                                Exit For
                                            End If
                                        Next
                                    End Sub
        sentinella.Start()
    End Sub

    ''' <summary>Runs azione; returns the messages shown meanwhile.</summary>
    Public Function fnMessaggi(azione As Action) As List(Of String)
        Dim n As Integer = messaggi.Count
        azione()
        Application.DoEvents()
        Return messaggi.Skip(n).ToList
    End Function

    Public Function fnAvvia(c As ClientFixture, user As String, pwd As String) As nsRifiutiP.frmAvvio
        fnSentinella()
        Return c.fnAvvia(user, pwd, True)
    End Function

    ''' <summary>The open form of that type (the last opened).</summary>
    Public Function fnForm(Of T As Form)() As T
        Dim ris As T = Nothing
        For Each f As Form In Application.OpenForms
            If TypeOf f Is T Then ris = f
        Next
        Return ris
    End Function

    ''' <summary>A control of a form by name.</summary>
    Public Function fnCtl(Of T As Control)(f As Control, nome As String) As T
        Return DirectCast(f.Controls.Find(nome, True)(0), T)
    End Function

    ''' <summary>A message box: Mono's MessageBoxForm (MsgBox) or the program's own (app.msgBox).</summary>
    Public Function fnIsMsg(f As Form) As Boolean
        Return f.GetType.Name = "MessageBoxForm" OrElse TypeOf f Is nsCheckDB.frmMessageBox
    End Function

    ''' <summary>The message box's text (Mono's MessageBoxForm keeps it in a field), with the details of the program's own.</summary>
    Public Function fnTesto(f As Form) As String
        If TypeOf f Is nsCheckDB.frmMessageBox Then Return DirectCast(f, nsCheckDB.frmMessageBox).ndMessage & " | " & DirectCast(f, nsCheckDB.frmMessageBox).ndDetails
        Dim fi = f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        Return If(IsNothing(fi), f.Text, CStr(fi.GetValue(f)))
    End Function

    Public Sub fnClick(f As Form, voce As String)
        fnVoce(f, voce).PerformClick()
        Application.DoEvents()
    End Sub
End Module

''' <summary>Clicks of a list form (frmModelloVista) and of an edit form (frmModelloMod), as a user makes them.</summary>
Public Module vista
    Public Function fnMenu(v As nsClient.frmModelloVista) As nsClient.tlsMenuVista
        Return fnCtl(Of nsClient.tlsMenuVista)(v, "mnu")
    End Function

    ''' <summary>Selects the grid row whose column col shows valore; False if there is none.</summary>
    Public Function fnSeleziona(v As nsClient.frmModelloVista, col As String, valore As Object) As Boolean
        Dim g As DataGridView = v.dgv.ndGriglia
        For Each r As DataGridViewRow In g.Rows
            Dim drv = TryCast(r.DataBoundItem, DataRowView)
            If drv IsNot Nothing AndAlso Convert.ToString(drv(col)) = Convert.ToString(valore) Then
                g.CurrentCell = r.Cells(g.Columns.Cast(Of DataGridViewColumn).First(Function(k) k.Visible).Index)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>The values of column col shown in the grid.</summary>
    Public Function fnColonna(v As nsClient.frmModelloVista, col As String) As List(Of String)
        Dim ris As New List(Of String)
        For Each r As DataGridViewRow In v.dgv.ndGriglia.Rows
            Dim drv = TryCast(r.DataBoundItem, DataRowView)
            If drv IsNot Nothing Then ris.Add(Convert.ToString(drv(col)))
        Next
        Return ris
    End Function

    ''' <summary>Types into a field of an edit form (ndTextBox).</summary>
    Public Sub fnScrivi(f As Form, campo As String, testo As String)
        Dim c = fnCtl(Of nsControls.ndTextBox)(f, campo)
        c.Text = testo
        Application.DoEvents()
    End Sub

    Public Sub fnSpunta(f As Form, campo As String, valore As Boolean)
        fnCtl(Of nsControls.ndCheckBox)(f, campo).value = If(valore, CheckState.Checked, CheckState.Unchecked)
        Application.DoEvents()
    End Sub

    Public Function fnTestoCampo(f As Form, campo As String) As String
        Return fnCtl(Of Control)(f, campo).Text
    End Function

    Public Function fnSpuntato(f As Form, campo As String) As Boolean
        Return fnCtl(Of nsControls.ndCheckBox)(f, campo).value = CheckState.Checked
    End Function

    ''' <summary>Salva of an edit form; the messages shown are returned.</summary>
    Public Function fnSalva(f As nsClient.frmModelloMod) As List(Of String)
        Return fnMessaggi(Sub() f.bttSalva.PerformClick())
    End Function
End Module

''' <summary>
''' Modal dialogs driven as a user does: each step waits for its dialog (the topmost modal form of its type) and acts on it;
''' a step that opens a further dialog goes on in the next ticks. Message boxes are left to fnSentinella.
''' </summary>
Public Class clsDialoghi
    Public Class clsPasso
        Public tipo As Type
        Public azione As Action(Of Form)
    End Class

    Private passi As New Queue(Of clsPasso)
    ''' <summary>The messages shown during Esegui.</summary>
    Public messaggi As List(Of String)

    Public Function Passo(Of T As Form)(azione As Action(Of T)) As clsDialoghi
        passi.Enqueue(New clsPasso With {.tipo = GetType(T), .azione = Sub(f) azione(DirectCast(f, T))})
        Return Me
    End Function

    Private timers As New List(Of Timer)
    ''' <summary>The dialogs on which a step runs (a step waits until the step below it on the same dialog returns).</summary>
    Private inCorso As New HashSet(Of Form)

    ''' <summary>
    ''' A new timer for each step: Mono runs no tick of a timer while its own tick handler runs, and a step may open a
    ''' further modal dialog from within it.
    ''' </summary>
    Private Sub fnNuovoTimer()
        Dim t As New Timer With {.Interval = 150}
        timers.Add(t)
        AddHandler t.Tick, Sub()
                               Dim cima As Form = Nothing
                               For Each f As Form In Application.OpenForms
                                   If fnIsMsg(f) Then Return
                                   If f.Modal AndAlso f.Visible Then cima = f
                               Next
                               If passi.Count > 0 AndAlso cima IsNot Nothing AndAlso passi.Peek.tipo.IsInstanceOfType(cima) AndAlso Not inCorso.Contains(cima) Then
                                   Dim p = passi.Dequeue()
                                   t.Stop()
                                   fnNuovoTimer()
                                   inCorso.Add(cima)
                                   Try
                                       p.azione(cima)
                                   Finally
                                       inCorso.Remove(cima)
                                   End Try
                               End If
                           End Sub
        t.Start()
    End Sub

    ''' <summary>Runs apri (which opens the first dialog); returns when it returns. All steps must have run.</summary>
    Public Sub Esegui(apri As Action)
        fnNuovoTimer()
        Try
            messaggi = fnMessaggi(apri)
        Finally
            For Each t In timers
                t.Stop()
            Next
        End Try
        Assert.Empty(passi)
    End Sub
End Class

Public Module pickers
    ''' <summary>The browse button of a field (ndTextBox with ndSfoglia).</summary>
    Public Sub fnSfoglia(f As Form, campo As String)
        Dim c = fnCtl(Of nsControls.ndTextBox)(f, campo)
        ' the tab that holds it brought to the front first, as a user does
        Dim p As Control = c.Parent
        While p IsNot Nothing
            If TypeOf p Is TabPage Then DirectCast(p.Parent, TabControl).SelectedTab = DirectCast(p, TabPage)
            p = p.Parent
        End While
        Application.DoEvents()
        c.Controls.OfType(Of Button).First.PerformClick()
    End Sub

    ''' <summary>In a list form: double-click on the row whose column col shows valore.</summary>
    Public Sub fnDoppioClick(v As nsClient.frmModelloVista, col As String, valore As Object)
        Assert.True(fnSeleziona(v, col, valore))
        Dim g As DataGridView = v.dgv.ndGriglia
        Dim m = GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic)
        m.Invoke(g, New Object() {New DataGridViewCellEventArgs(g.CurrentCell.ColumnIndex, g.CurrentCell.RowIndex)})
    End Sub
End Module

''' <summary>The child grid of an edit form (ndGrigliaMolti), clicked and typed into as a user does.</summary>
Public Module griglia
    ''' <summary>Click on the browse button of column col in row riga (Rows.Count - 1: the new row).</summary>
    Public Sub fnSfogliaCella(g As DataGridView, col As String, riga As Integer)
        Dim m = GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.Instance Or BindingFlags.NonPublic)
        m.Invoke(g, New Object() {New DataGridViewCellEventArgs(g.Columns(col & "__sfoglia").Index, riga)})
        Application.DoEvents()
    End Sub

    ''' <summary>A value typed or ticked in a cell.</summary>
    Public Sub fnCella(g As DataGridView, col As String, riga As Integer, valore As Object)
        g.CurrentCell = g.Rows(riga).Cells(col)
        g.Rows(riga).Cells(col).Value = valore
        Application.DoEvents()
    End Sub

    ''' <summary>The row selected and the Delete key pressed.</summary>
    Public Sub fnEliminaRiga(g As DataGridView, riga As Integer)
        g.CurrentCell = g.Rows(riga).Cells(0)
        g.Rows(riga).Selected = True
        Dim m = GetType(DataGridView).GetMethod("ProcessDataGridViewKey", BindingFlags.Instance Or BindingFlags.NonPublic)
        m.Invoke(g, New Object() {New KeyEventArgs(Keys.Delete)})
        Application.DoEvents()
    End Sub

    Public Function fnValore(g As DataGridView, col As String, riga As Integer) As Object
        Return g.Rows(riga).Cells(col).Value
    End Function
End Module
