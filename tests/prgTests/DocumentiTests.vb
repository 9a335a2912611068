Imports System.Reflection
Imports nsClient.modAvvio
Imports Xunit

''' <summary>
''' The documents of an azienda (frmVDocumenti, opened by the Documenti button of its list), clicked behind the expiry
''' check: a file attached through Allega's file dialog, opened, renamed, saved to disk through Scarica, deleted.
''' </summary>
<Collection("client")>
Public Class DocumentiTests
    ''' <summary>
    ''' The fixture is shared by every test class in the "client" collection.
    ''' </summary>
    Private c As ClientFixture
    Public Sub New(c As ClientFixture)
        Me.c = c
    End Sub

    ''' <summary>
    ''' Runs apri (a click that opens a modal form); meanwhile a timer offers the topmost form to the steps in order. A
    ''' step that takes it (True) acts through fnPoi; a form is offered again only when the action posted on it is over.
    ''' </summary>
    Private Sub fnPassi(apri As Action, ParamArray passi() As Func(Of Form, Boolean))
        ' n is the index of the next step, and fine is the deadline for the whole run.
        Dim n As Integer = 0
        Dim fine As Date = Now.AddSeconds(60)
        Dim t As New Timer With {.Interval = 150}
        AddHandler t.Tick, Sub()
                               ' The form on top is the last visible one in OpenForms.
                               Dim cima = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
                               Try
                                   If Now > fine Then Throw New TimeoutException("step " & n & " on " & cima?.GetType.Name)
                                   ' A step that returns False leaves n unchanged, so the same
                                   ' step is offered the next form on a later tick. Forms in
                                   ' inCorso are skipped while the action posted on them is still
                                   ' pending.
                                   If n < passi.Length AndAlso cima IsNot Nothing AndAlso Not inCorso.Contains(cima) AndAlso passi(n)(cima) Then n += 1
                               Catch ex As Exception
                                   ' the dialogs closed, so that the click returns
                                   errori.Add(ex)
                                   ' Pushing n past the end stops further steps, and closing every
                                   ' modal form lets the blocked apri return, so the error can be
                                   ' rethrown below.
                                   n = passi.Length + 1
                                   For Each m In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       m.Close()
                                   Next
                               End Try
                           End Sub
        ' errori is shared with fnPoi and with the timer, so it is emptied for each run.
        errori.Clear()
        t.Start()
        Try
            ' apri blocks while its modal dialogs are open; the Windows Forms timer keeps ticking
            ' inside their message loops.
            apri()
            Application.DoEvents()
        Finally
            t.Stop()
        End Try
        ' The first error recorded by a step or a posted action is rethrown with that error as the
        ' inner exception.
        If errori.Count > 0 Then Throw New Exception("in a dialog", errori(0))
        ' Every step must have run.
        Assert.Equal(passi.Length, n)
    End Sub

    ''' <summary>
    ''' These are forms with a posted action not yet run or finished; without this set, the timer
    ''' could offer the same form again before its action runs.
    ''' </summary>
    Private inCorso As New HashSet(Of Form)
    Private errori As New List(Of Exception)

    ''' <summary>Posts azione on the form (the timer goes on under the dialogs it opens); True.</summary>
    Private Function fnPoi(f As Form, azione As Action) As Boolean
        ' The form is marked before BeginInvoke, and unmarked in Finally even when the action
        ' throws. BeginInvoke runs the action later on the form's message loop, so the timer
        ' callback returns at once even if the action opens a modal dialog.
        inCorso.Add(f)
        f.BeginInvoke(Sub()
                          Try
                              azione()
                          Catch ex As Exception
                              errori.Add(ex)
                          Finally
                              inCorso.Remove(f)
                          End Try
                      End Sub)
        Return True
    End Function

    Private Shared Function fnCampo(o As Object, t As Type, nome As String) As Object
        ' Reads a non-public instance field that t declares, by name; a wrong name makes GetField
        ' return Nothing, and the call then fails.
        Return t.GetField(nome, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(o)
    End Function

    ''' <summary>Mono's file dialog (a form): the file name typed, then Apri/Salva.</summary>
    Private Function fnFileDialog(f As Form, dialogo As FileDialog, nome As String) As Boolean
        ' The dialog's name box comes from a private field of FileDialog. If the offered form does
        ' not contain it, the form is not this dialog's window, so the step returns False and
        ' waits.
        Dim casella = DirectCast(fnCampo(dialogo, GetType(FileDialog), "fileNameComboBox"), ComboBox)
        If Not f.Contains(casella) Then Return False
        Return fnPoi(f, Sub()
                            casella.Text = nome
                            DirectCast(fnCampo(dialogo, GetType(FileDialog), "openSaveButton"), Button).PerformClick()
                        End Sub)
    End Function

    Private Shared Function fnMessaggio(f As Form) As String
        If TypeOf f Is nsCheckDB.frmMessageBox Then Return DirectCast(f, nsCheckDB.frmMessageBox).ndMessage
        If f.GetType.Name = "MessageBoxForm" Then Return fnTestoMsgBox(f)
        Return Nothing
    End Function

    ''' <summary>A message box with that text, answered with that button (Ok, Yes, No).</summary>
    Private Function fnRispondi(f As Form, testo As String, pulsante As String) As Boolean
        If fnMessaggio(f) <> testo Then Return False
        ' A nsCheckDB box is answered by clicking its btnOk, btnYes or btnNo. Mono's box is
        ' answered by setting DialogResult, parsed ignoring case so that "Ok" gives
        ' DialogResult.OK, and on a modal form that closes it.
        If TypeOf f Is nsCheckDB.frmMessageBox Then Return fnPoi(f, Sub() DirectCast(fnCtl(f, "btn" & pulsante), Button).PerformClick())
        Return fnPoi(f, Sub() f.DialogResult = [Enum].Parse(GetType(DialogResult), pulsante, True))
    End Function

    Private Shared Function fnNomi(d As nsClient.frmVDocumenti) As List(Of String)
        ' Each name is the name and extension columns joined, for example "verbale" and ".pdf"
        ' give "verbale.pdf".
        Return d.dgv.ndDataSource.ndDt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name")) & CStr(r("extension"))).ToList
    End Function

    <Fact>
    Public Sub Documenti_AttachedToAnAzienda_ReadsBackTheSameBytes_GoneOnceDeleted()
        ' A fresh id per run keeps the azienda, its documents and the temp folder apart from other
        ' runs.
        Dim idAzienda As Long = RO.fnNewId()
        Dim rs As String = "Azienda documenti " & idAzienda
        db.fnExeNonQuery("insert into aziende (id, ragioneSociale) values (" & idAzienda & ", '" & rs & "')")
        Dim cartella = IO.Path.Combine(IO.Path.GetTempPath(), "documenti" & idAzienda)
        IO.Directory.CreateDirectory(cartella)
        ' There are 3000 bytes of i*7 mod 256; for example, i = 40 gives 280 mod 256 = 24. A
        ' truncated or shifted copy therefore fails the byte comparison.
        Dim dati As Byte() = Enumerable.Range(0, 3000).Select(Function(i) CByte(i * 7 Mod 256)).ToArray
        Dim file = IO.Path.Combine(cartella, "verbale.pdf")
        IO.File.WriteAllBytes(file, dati)
        Dim copia = IO.Path.Combine(cartella, "copia.pdf")
        Dim f = fnAvvia(c, "Amministratore", "admin")
        ' the client's handler of a click's error, which its start adds in front of the launcher check
        Dim gestore = DirectCast([Delegate].CreateDelegate(GetType(Threading.ThreadExceptionEventHandler), GetType(nsClient.modAvvio).GetMethod("fnThreadException", BindingFlags.Static Or BindingFlags.NonPublic)), Threading.ThreadExceptionEventHandler)
        ' The client's private handler is attached for this test only and removed in Finally.
        AddHandler Application.ThreadException, gestore
        Try
            fnClick(f, "btnAziende")
            Dim v = fnForm(Of nsRifiutiP.frmVAziende)()
            Dim g As DataGridView = v.dgv.ndGriglia
            ' The row is picked by its bound id, and the current cell goes on the first visible
            ' column, because a DataGridView refuses a hidden cell as its current cell.
            g.CurrentCell = g.Rows.Cast(Of DataGridViewRow).First(Function(r) CLng(DirectCast(r.DataBoundItem, DataRowView)("id")) = idAzienda).Cells(g.Columns.Cast(Of DataGridViewColumn).First(Function(k) k.Visible).Index)
            Dim mnu As nsClient.tlsMenuVista = fnMembro(v, "mnu")
            ' hidden by default; a list shows it through its menu's button
            mnu.btnDocumenti.Visible = True
            Assert.True(mnu.Items.Contains(mnu.btnDocumenti))

            Dim d As nsClient.frmVDocumenti = Nothing
            Dim erroreApri As Exception = Nothing
            ' The steps run in order: attach through the open dialog, confirm, open, answer the
            ' error and exit boxes if opening failed, rename, download through the save dialog,
            ' confirm, delete, confirm, close.
            fnPassi(Sub() mnu.btnDocumenti.PerformClick(),
                    Function(x)
                        If Not TypeOf x Is nsClient.frmVDocumenti Then Return False
                        d = x
                        ' A new azienda starts with no documents.
                        Assert.Empty(fnNomi(d))
                        Return fnPoi(x, Sub() DirectCast(fnMembro(d, "btnAllega"), ToolStripItem).PerformClick())
                    End Function,
                    Function(x) fnFileDialog(x, fnMembro(d, "ofd"), file),
                    Function(x) fnRispondi(x, "Il file è stato allegato con successo", "Ok"),
                    Function(x)
                        If x IsNot d Then Return False
                        Assert.Equal({"verbale.pdf"}, fnNomi(d))
                        ' a click's error goes to the client's handler, as the message loop sends it
                        Return fnPoi(x, Sub()
                                            Try
                                                DirectCast(fnMembro(d, "btnApri"), ToolStripItem).PerformClick()
                                            Catch ex As Exception
                                                erroreApri = ex
                                                Application.OnThreadException(ex)
                                            End Try
                                        End Sub)
                    End Function,
                    Function(x) (x Is d AndAlso IsNothing(erroreApri)) OrElse fnRispondi(x, "Si è verificato un errore lato client non gestito. Per maggiori informazioni premere il tasto 'Dettagli'", "Ok"),
                    Function(x) (x Is d AndAlso IsNothing(erroreApri)) OrElse fnRispondi(x, "Si vuole uscire?", "No"),
                    Function(x)
                        ' If opening did not fail, the two steps before passed on d without
                        ' acting, and d is offered here again.
                        If x IsNot d Then Return False
                        Return fnPoi(x, Sub() DirectCast(fnMembro(d, "btnRinomina"), ToolStripItem).PerformClick())
                    End Function,
                    Function(x)
                        ' The rename prompt is the first form other than d that has a TextBox; its
                        ' OK button confirms the new name.
                        Dim casella = x.Controls.OfType(Of TextBox).FirstOrDefault
                        If x Is d OrElse casella Is Nothing Then Return False
                        Return fnPoi(x, Sub()
                                            casella.Text = "verbale rinominato"
                                            x.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                        End Sub)
                    End Function,
                    Function(x)
                        If x IsNot d Then Return False
                        ' The rename is expected to keep the extension.
                        Assert.Equal({"verbale rinominato.pdf"}, fnNomi(d))
                        Return fnPoi(x, Sub() DirectCast(fnMembro(d, "btnScarica"), ToolStripItem).PerformClick())
                    End Function,
                    Function(x) fnFileDialog(x, fnMembro(d, "sfd"), copia),
                    Function(x) fnRispondi(x, "File scaricato con successo.", "Ok"),
                    Function(x)
                        If x IsNot d Then Return False
                        ' Elimina is on d's own mnu menu, reached late-bound.
                        Return fnPoi(x, Sub() fnMembro(d, "mnu").btnElimina.PerformClick())
                    End Function,
                    Function(x) fnRispondi(x, "Eliminare il documento?", "Yes"),
                    Function(x)
                        If x IsNot d Then Return False
                        Assert.Empty(fnNomi(d))
                        Return fnPoi(x, Sub() d.Close())
                    End Function)

            ' The downloaded copy must hold the same bytes as the attached file.
            Assert.Equal(dati, IO.File.ReadAllBytes(copia))
            ' The documenti row is expected to remain, marked cancel, and its stored bytes are
            ' still retrievable by id_doc.
            Dim riga = db.fnExeDR("select * from documenti where id_aziende = " & idAzienda)
            Assert.True(CBool(riga("cancel")))
            Assert.Equal(dati, app.doc.fnRetrieveDoc(CLng(riga("id_doc"))).data)
            v.Close()
        Finally
            ' The stored bytes are deleted first, from the _DOC database's table and then from the
            ' local _doc, because both subqueries need the documenti rows that are deleted next.
            For Each tabella In {db.getDbName & "_DOC.dbo._doc", "_doc"}
                db.fnExeNonQuery("delete from " & tabella & " where id in (select id_doc from documenti where id_aziende = " & idAzienda & ")")
            Next
            db.fnExeNonQuery("delete from documenti where id_aziende = " & idAzienda)
            db.fnExeNonQuery("delete from aziende where id = " & idAzienda)
            IO.Directory.Delete(cartella, True)
            RemoveHandler Application.ThreadException, gestore
            f.Close()
        End Try
    End Sub
End Class
