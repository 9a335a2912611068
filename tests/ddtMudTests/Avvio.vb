Imports System.Reflection
Imports Xunit

''' <summary>
''' The client program started behind its launcher check (as in clientTests), and what a user does on
''' its forms: clicks, the forms open, dialogs answered from a WinForms timer.
''' </summary>
Public Module Avvio
    Private Const tutti As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>frmAvvio's start steps, behind the launcher check, and the real login.</summary>
    Public Function fnAvvia(c As ClientFixture, user As String, pwd As String) As nsRifiutiP.frmAvvio
        Return c.fnAvvia(user, pwd, True)
    End Function

    ''' <summary>A field (control, menu item) of a form, by name.</summary>
    Public Function fnCampo(f As Object, nome As String) As Object
        Dim t As Type = f.GetType
        Do While t IsNot Nothing
            Dim p = t.GetProperty(nome, tutti Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(f)
            Dim fi = t.GetField(nome, tutti Or BindingFlags.DeclaredOnly)
            If fi IsNot Nothing Then Return fi.GetValue(f)
            t = t.BaseType
        Loop
        Throw New ArgumentException(nome)
    End Function

    ''' <summary>Clicks a button or menu item of a form, as the user does.</summary>
    Public Sub fnClick(f As Object, nome As String)
        Dim o = fnCampo(f, nome)
        If TypeOf o Is ToolStripItem Then
            ' the user sees and can press it
            Assert.True(DirectCast(o, ToolStripItem).Available AndAlso DirectCast(o, ToolStripItem).Enabled, nome & " non disponibile")
            ' PerformClick does nothing on an item whose strip is not shown: the click itself
            GetType(ToolStripItem).GetMethod("OnClick", tutti).Invoke(o, {EventArgs.Empty})
        Else
            DirectCast(o, Button).PerformClick()
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>The open form of that type name (the last opened), or Nothing.</summary>
    Public Function fnForm(nome As String) As Form
        Dim ris As Form = Nothing
        For Each f As Form In Application.OpenForms
            If f.GetType.Name = nome Then ris = f
        Next
        Return ris
    End Function

    ''' <summary>The text a dialog shows: a message box's title and message, else its type and title.</summary>
    Public Function fnTestoDialogo(d As Form) As String
        Dim fi = d.GetType.GetField("msgbox_text", tutti)
        If fi IsNot Nothing Then Return d.Text & ": " & CStr(fi.GetValue(d))
        Dim lbl = d.Controls.Find("lblMessage", True)
        If lbl.Length > 0 Then Return d.Text & ": " & lbl(0).Text
        Return d.GetType.Name & " " & d.Text
    End Function

    ''' <summary>
    ''' Runs azione while a timer answers the modal dialogs it opens: risposta gets the newest modal
    ''' form and acts on it (again on later ticks while that form stays open). A dialog still open
    ''' after a minute is closed and reported as the failure.
    ''' </summary>
    Public Sub fnConDialoghi(azione As Action, risposta As Action(Of Form))
        Dim prima As New HashSet(Of Form)
        For Each f As Form In Application.OpenForms
            prima.Add(f)
        Next
        Dim errore As Exception = Nothing
        Dim orologio = Diagnostics.Stopwatch.StartNew
        Dim t As New Timer With {.Interval = 150}
        AddHandler t.Tick, Sub()
                               t.Stop()
                               Dim ultimo As Form = Nothing
                               Try
                                   For Each f As Form In Application.OpenForms
                                       If Not prima.Contains(f) AndAlso f.Visible AndAlso f.Modal Then ultimo = f
                                   Next
                                   If ultimo Is Nothing Then Return
                                   If orologio.Elapsed.TotalSeconds > 60 Then
                                       If errore Is Nothing Then errore = New TimeoutException("dialogo rimasto aperto: " & fnTestoDialogo(ultimo))
                                       ultimo.Close()
                                   Else
                                       risposta(ultimo)
                                   End If
                               Catch ex As Exception
                                   If errore Is Nothing Then errore = ex
                                   If ultimo IsNot Nothing AndAlso ultimo.Visible Then ultimo.Close()
                               Finally
                                   t.Start()
                               End Try
                           End Sub
        t.Start()
        Try
            azione()
            Application.DoEvents()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        If errore IsNot Nothing Then Throw New Exception("dialogo: " & errore.Message, errore)
    End Sub
    ''' <summary>Runs azione; any dialog it opens is unexpected: it is closed and reported.</summary>
    Public Sub fnSenzaDialoghi(azione As Action)
        fnConDialoghi(azione, AddressOf fnInatteso)
    End Sub

    ''' <summary>A dialog the test did not expect: closed, and its text reported.</summary>
    Public Sub fnInatteso(d As Form)
        Dim testo = fnTestoDialogo(d)
        d.Close()
        Throw New Exception("dialogo inatteso: " & testo)
    End Sub

    ''' <summary>In a list form (search dialog), selects the row of that id and double-clicks it.</summary>
    Public Sub fnScegli(v As Form, id As Long)
        Dim g As DataGridView = DirectCast(fnCampo(v, "dgv"), nsControls.clsGriglia).ndGriglia
        For Each r As DataGridViewRow In g.Rows
            Dim drv = TryCast(r.DataBoundItem, DataRowView)
            If drv IsNot Nothing AndAlso CLng(drv.Row("id")) = id Then
                Dim col = g.Columns.Cast(Of DataGridViewColumn).First(Function(x) x.Visible)
                g.CurrentCell = r.Cells(col.Index)
                GetType(DataGridView).GetMethod("OnCellDoubleClick", tutti).Invoke(g, {New DataGridViewCellEventArgs(col.Index, r.Index)})
                Return
            End If
        Next
        Throw New Exception("riga " & id & " non trovata in " & v.Name)
    End Sub

    ''' <summary>Selects the row of that id in a list form.</summary>
    Public Sub fnSeleziona(v As Form, id As Long)
        Dim g As DataGridView = DirectCast(fnCampo(v, "dgv"), nsControls.clsGriglia).ndGriglia
        For Each r As DataGridViewRow In g.Rows
            Dim drv = TryCast(r.DataBoundItem, DataRowView)
            If drv IsNot Nothing AndAlso CLng(drv.Row("id")) = id Then
                g.CurrentCell = r.Cells(g.Columns.Cast(Of DataGridViewColumn).First(Function(x) x.Visible).Index)
                Return
            End If
        Next
        Throw New Exception("riga " & id & " non trovata in " & v.Name)
    End Sub
End Module
