' Shows in a grid the documents linked to one reference record, and lets the user open, edit,
' attach, rename, download and soft-delete them. fnInitialize builds the grid's SQL data source
' from three values passed in the form parameter. Each grid action reads the selected row's id and
' id_doc, works through app.doc and db, then reports the changed row through iDataSync so the grid
' can update. Attachments come from a file dialog, a watched scanner folder or drag and drop, and
' all of them end in the fnAllega overloads, which store the content and insert a documenti row.
Imports ns.ndIO
Imports ns.nsDB
Imports System.Data.SqlClient
Imports ns._byteArray
Imports System.IO
Imports nsControls

Public Class frmVDocumenti
    Inherits frmModelloVista

#Region "Overridde/Shadow"
    ''' <summary>
    ''' Read from the form parameter in fnInitialize. fnQuery filters on the named column, and
    ''' fnAllega writes the type and the reference id into each new documenti row.
    ''' </summary>
    Protected _tipoDocumento$
    Protected _idRiferimento&
    Protected _nameColRiferimento$

    ''' <summary>
    ''' Hides the base grid member with a clsGriglia built on dgvControl. Every handler below reads
    ''' selection and values through it.
    ''' </summary>
    Public Shadows WithEvents dgv As clsGriglia
    Protected Overrides Sub fnInitialize()
        ' The parameter must be a Dictionary(Of String, Object) with all three keys. A missing key
        ' throws KeyNotFoundException, and a different parameter type fails the cast.
        _tipoDocumento = CType(s.parametro, Dictionary(Of String, Object))("tipoDocumento")
        _idRiferimento = CType(s.parametro, Dictionary(Of String, Object))("idRiferimento")
        _nameColRiferimento = CType(s.parametro, Dictionary(Of String, Object))("nameColRiferimento")

        dgv = ns._Modulo.ui.BuildUp(dgvControl).p

        dgv.ndDataSource = _
            New clsDataSourceSQL( _
                db, fnQuery(_idRiferimento, _nameColRiferimento), 1000)

        ndNomeTabella = "documenti"
        fnInitializeControls(dgv, pnl, mnu)

        ' The grid is initialised before its ordering flag is set, and fnRefresh then loads the
        ' first rows.
        dgv.fnInitialize(True)
        dgv.setOrderBy(False)
        dgv.fnRefresh()
    End Sub

    Protected Overridable Function fnQuery( _
        ByVal idRiferimento&, ByVal nameColRiferimento$) As String
        ' Rows with cancel=1 are left out, so fnMnuEliminaClick only hides rows. The left join
        ' keeps a documenti row even when it has no _doc row; its name columns are then null.
        ' Example: column id_cliente with id 42 appends "and id_cliente=42".
        Return "select D.id,D.id_doc,D.tipo,D.cancel,_D.name, _D.extension, _D.dateCreate, _D.size from documenti D left join _doc _D on _D.id=D.id_doc where D.cancel=0 and " & nameColRiferimento & "=" & idRiferimento
    End Function

    ''' <summary>
    ''' Opens the selected document as fnMnuApriClick does, but passes False as the last argument.
    ''' It also subscribes to evClosed, so any changes are stored when the opened document closes.
    ''' </summary>
    Protected Overrides Sub fnMnuModificaClick()
        ' getSelectedId is the documenti row id, while id_doc in the same row is the key that
        ' app.doc uses to fetch the stored file.
        Dim docId& = dgv.getSelectedId 'id del documento salvato in basedb
        If docId > 0 Then
            Dim idDoc& = dgv.getValue(dgv.getSelectedRowIndex, "id_doc")
            Dim doc = app.doc.fnRetrieveDoc(idDoc)
            Dim doc2 As clsDocGest.clsDocOpen = _
                doc.fnOpen(Me, app.doc, docId, False)
            AddHandler doc2.evClosed, AddressOf doc2_evClosed
        End If
    End Sub
    ''' <summary>
    ''' On a modified close, the saved file at e.fileName is published as a new stored document, and
    ''' the documenti row is pointed at the new id_doc. The previous _doc row is not touched here.
    ''' e.docId is the documenti id that was passed to fnOpen.
    ''' </summary>
    Private Sub doc2_evClosed(ByVal sender As Object, ByVal e As clsDocGest.clsDocOpen.clsClosedPar)
        If e.isModified Then
            Dim idDoc& = app.doc.fnPublishDoc(Path.GetFileName(e.fileName), True, e.fileName)
            db.fnExeNonQuery("Update documenti set id_doc=" & idDoc & " where id=" & e.docId)

            DirectCast(dgv.ndDataSource, iDataSync).fnDataSync(enDataSyncType.UPDATE, e.docId)
        End If
    End Sub

    ''' <summary>
    ''' Sets cancel=1 instead of deleting the row. DefaultButton2 makes No the default answer, so
    ''' pressing Enter does not delete.
    ''' </summary>
    Protected Overrides Sub fnMnuEliminaClick()
        Dim id& = dgv.getSelectedId
        If id > 0 Then
            If MsgBox("Eliminare il documento?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Question, "Attenzione") = MsgBoxResult.Yes Then
                db.fnExeScalar("Update documenti set cancel=1 where id=" & id)
                DirectCast(dgv.ndDataSource, iDataSync).fnDataSync(enDataSyncType.DELETE, id)
            End If
        End If
    End Sub

    'apriDoc
    Private Sub btnApri_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles btnApri.Click
        fnMnuApriClick()
    End Sub
    ''' <summary>
    ''' Same lookup as fnMnuModificaClick, but with True as the last argument and no close handler,
    ''' so nothing is written back.
    ''' </summary>
    Protected Friend Overridable Sub fnMnuApriClick()
        Dim docId& = dgv.getSelectedId 'id del documento salvato in basedb
        If docId > 0 Then
            Dim idDoc& = dgv.getValue(dgv.getSelectedRowIndex, "id_doc")
            Dim doc = app.doc.fnRetrieveDoc(idDoc)
            Dim doc2 = doc.fnOpen(Me, app.doc, docId, True)
        End If
    End Sub

    'allegaDaDisco
    Private Sub btnAllega_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles btnAllega.Click
        fnMnuAllegaClick(Nothing)
    End Sub
    ''' <summary>
    ''' The button passes Nothing for the extra columns. The success message appears only when
    ''' fnAllega returns True; cancelling the dialog does nothing.
    ''' </summary>
    Protected Friend Overridable Sub fnMnuAllegaClick(ByVal lstParDocumenti As Dictionary(Of String, Object))
        If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            If fnAllega(Path.GetFileName(ofd.FileName), ofd.FileName, lstParDocumenti) Then
                app.msgBox("Il file è stato allegato con successo")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Calls the path hook before the file is read, then loads the whole file into memory. The byte
    ''' overload then calls its own hook, so both hooks run on this path.
    ''' </summary>
    Protected Friend Overridable Function fnAllega(ByVal namePublish$, ByVal fullName$, ByVal lstParDocumenti As Dictionary(Of String, Object)) As Boolean
        If IsNothing(lstParDocumenti) Then lstParDocumenti = New Dictionary(Of String, Object)

        If fnConfermaAllegato(fullName) Then
            Dim data() As Byte = My.Computer.FileSystem.ReadAllBytes(fullName)
            Return fnAllega(namePublish, data, lstParDocumenti)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Stores the bytes first to obtain newIdDoc, then inserts a documenti row that points to them.
    ''' Each key of lstParDocumenti is used as both a column name and a parameter name.
    ''' </summary>
    Protected Friend Overridable Function fnAllega(ByVal namePublish$, ByVal data() As Byte, ByVal lstParDocumenti As Dictionary(Of String, Object)) As Boolean
        If IsNothing(lstParDocumenti) Then lstParDocumenti = New Dictionary(Of String, Object)

        If fnConfermaAllegato(data, namePublish) Then
            'salvo fisico
            Dim newIdDoc& = app.doc.fnPublishDoc(namePublish, True, data)


            ' The documenti id is obtained here rather than by the insert, so the same value can
            ' be passed to fnDataSync afterwards.
            Dim newId& = RO.fnNewId()

            Dim sql$ = ""
            ' Each loop leaves a trailing comma, which Mid removes. Example: column id_cliente and
            ' the key note, with newId 7 and newIdDoc 15, give "Insert Into documenti
            ' (id,id_doc,tipo,cancel,id_cliente,note) Values (7,15,
            ' @tipoDocumento,0,@idRiferimento,@note)".
            sql = "Insert Into " & "documenti (id,id_doc,tipo,cancel," & _nameColRiferimento & ","
            For Each parName In lstParDocumenti.Keys
                sql &= parName & ","
            Next
            sql = Mid(sql, 1, Len(sql) - 1) & ") Values (" & newId & "," & newIdDoc & ", @tipoDocumento,0,@idRiferimento,"
            For Each parName In lstParDocumenti.Keys
                sql &= "@" & parName & ","
            Next
            sql = Mid(sql, 1, Len(sql) - 1) & ")"
            Dim sqlcmd As New SqlCommand(sql)

            sqlcmd.Parameters.Add("@tipoDocumento", SqlDbType.VarChar).Value = _tipoDocumento
            sqlcmd.Parameters.Add("@idRiferimento", SqlDbType.BigInt).Value = _idRiferimento
            ' Extra values use AddWithValue, so each SQL type is inferred from the .NET value.
            For Each par In lstParDocumenti
                sqlcmd.Parameters.AddWithValue("@" & par.Key, par.Value)
            Next

            db.fnExeNonQuery(sqlcmd)

            DirectCast(dgv.ndDataSource, iDataSync).fnDataSync(enDataSyncType.INSERT, newId)

            Return True
        Else
            Return False
        End If
    End Function

    <Obsolete("Non è proprio obsoleta perché viene chiamata prima di leggere il file che può fare comodo, però a volte non viene chiamata quindi bisogna fare attenzione")> _
    Protected Friend Overridable Function fnConfermaAllegato(ByVal fullname$) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Returning False from an override stops fnAllega before anything is stored. This hook runs on
    ''' every attach path.
    ''' </summary>
    Protected Friend Overridable Function fnConfermaAllegato(ByVal data() As Byte, ByVal namePublish As String) As Boolean
        Return True
    End Function

    Protected Overrides Sub fnDgvDoubleClick(ByVal e As nsControls.clsGriglia.clsDoubleClickRecordEventArgs)
        fnMnuApriClick()
    End Sub

    'rinomina doc
    Private Sub btnRinomina_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles btnRinomina.Click
        ' Changes only _doc.name for the selected document; the extension is left as it is. The
        ' current name is pre-filled in the prompt.
        Dim docId& = dgv.getSelectedId 'id del documento salvato in basedb
        If docId > 0 Then
            Dim idDoc& = dgv.getValue(dgv.getSelectedRowIndex, "id_doc")
            Dim oldName$ = _
                db.fnExeScalar("Select name from _doc where id=" & idDoc)
            Dim sNewName$ = InputBox("Inserire il nuovo nome:", "Attenzione", oldName)
            ' InputBox returns an empty string on Cancel, so a cancel and an empty entry are both
            ' ignored.
            If sNewName <> String.Empty AndAlso sNewName <> "" Then
                If ndIsContainsCaratteriNonValidi(sNewName) Then
                    app.msgBox("Il nome contiene caratteri non validi", enMsgType.informazione, enMsgButton.Ok)
                    Exit Sub
                End If


                Dim sqlcmd As New SqlCommand("Update _doc set name=@name where id=" & idDoc)
                sqlcmd.Parameters.Add("@name", SqlDbType.VarChar).Value = sNewName
                db.fnExeNonQuery(sqlcmd)
                ' Reloads the whole grid rather than syncing a single row.
                dgv.fnRefresh()
            End If
        End If
    End Sub

    'scaricaDoc
    Private Sub btnScarica_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles btnScarica.Click
        Dim id& = dgv.getSelectedId 'id del documento salvato in basedb
        If id > 0 Then
            Dim idDoc& = dgv.getValue(dgv.getSelectedRowIndex, "id_doc")
            Dim doc = app.doc.fnRetrieveDoc(idDoc)

            ' The save dialog is pre-filled with the stored name followed by the stored extension.
            sfd.FileName = doc.name & doc.extension

            If sfd.ShowDialog = DialogResult.OK Then
                Try
                    ' If the write fails, the error is shown and the method exits before the
                    ' success message.
                    ndWriteFile(sfd.FileName, doc.data)
                Catch ex As Exception
                    app.msgBox("Errore nello scaricare il file.", ex.ToString, enMsgType.errore)
                    Exit Sub
                End Try

                app.msgBox("File scaricato con successo.")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns True at the first listed character found. Example: "a/b" returns True at the "/"
    ''' check, while "Fattura 3" passes every check and returns False.
    ''' </summary>
    Private Function ndIsContainsCaratteriNonValidi(ByVal s As String) As Boolean
        'verifico che non contenga caratteri non inseribili
        If s.Contains("\") Then Return True
        If s.Contains("!") Then Return True
        If s.Contains("""") Then Return True
        If s.Contains("£") Then Return True
        If s.Contains("$") Then Return True
        If s.Contains("%") Then Return True
        If s.Contains("&") Then Return True
        If s.Contains("/") Then Return True
        If s.Contains("?") Then Return True
        If s.Contains("°") Then Return True
        If s.Contains("|") Then Return True

        Return False
    End Function


    'gestione monitoring cartella scanner
    Public Sub ndStartMonitoringFolder(ByVal folder As String)
        ' The folder is set before events are enabled, so Created events only fire for the new
        ' path.
        fsw.Path = folder
        fsw.EnableRaisingEvents = True
    End Sub
    Private Sub fsw_Created( _
        ByVal sender As Object, _
        ByVal e As System.IO.FileSystemEventArgs) _
        Handles fsw.Created
        ' The file name shown in the prompt drops the extension. Example: "scan01.pdf" gives
        ' Mid(name, 1, 10-4), which is "scan01". The extension is added back when attaching.
        Dim fi As New FileInfo(e.FullPath)

        If app.msgBox("E' stato individuato un nuovo file di nome " & e.Name & vbNewLine & "Lo si vuole allegare?", enMsgType.domanda, enMsgButton.YesNo).button = enMsgButton.Yes Then
            Dim newName$ = InputBox("Inserire il nome con cui si vuole allegare il file." & vbNewLine & "Attendere che lo scanner abbia terminato di scannerizzare prima di premere ok", "Attenzione", Mid(fi.Name, 1, Len(fi.Name) - Len(fi.Extension)))
            If newName <> String.Empty AndAlso newName <> "" Then

                If ndIsContainsCaratteriNonValidi(newName) Then
                    app.msgBox("Il nome contiene caratteri non validi", enMsgType.informazione, enMsgButton.Ok)
                    Exit Sub
                End If

                'verifico che il file non sia lockato
                If fi.Length = 0 Then
                    app.msgBox("Il file selezionato occupa 0 byte; impossibile allegarlo.", enMsgType.attenzione, enMsgButton.Ok)
                    Exit Sub
                End If
                Dim fs As System.IO.FileStream
                Try
                    ' An exclusive open fails while another process still holds the file. The
                    ' stream is closed at once, before fnAllega reads the file.
                    fs = System.IO.File.Open(fi.FullName, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
                    fs.Close()
                Catch ex As Exception
                    app.msgBox("Il file selezionato è in uso da un altro programma; impossibile allegarlo.", enMsgType.attenzione, enMsgButton.Ok)
                    Exit Sub
                End Try

                If fnAllega(newName & fi.Extension, fi.FullName, Nothing) Then
                    app.msgBox("Il file è stato allegato con successo")
                End If

            End If
        End If
    End Sub
    Private Sub frmVDocumenti_FormClosed( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosedEventArgs) _
        Handles Me.FormClosed
        ' Stops the watcher so no Created prompts appear after the form has closed.
        fsw.EnableRaisingEvents = False
    End Sub

    'drag drop
    '--->drag drop from outlook
    Private Sub dgvControl_DragDrop( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs) _
        Handles dgvControl.DragDrop
        ' Formats are tried in order: Outlook messages, then dropped file paths, then a single
        ' virtual file described by FileGroupDescriptor.
        If CanFocus Then
            e.Effect = DragDropEffects.Copy
            If e.Data.GetDataPresent("RenPrivateMessages") Then
                Dim o As New Microsoft.Office.Interop.Outlook.Application
                Dim ml As Microsoft.Office.Interop.Outlook.MailItem
                Dim c As Object
                Dim msgFile$
                Dim subject$
                Dim DropPath$

                ' Outlook collections start at 1. Selected items that are not MailItem are
                ' skipped.
                For i = 1 To o.ActiveExplorer.Selection.Count
                    c = o.ActiveExplorer.Selection(i)
                    If TypeOf c Is Microsoft.Office.Interop.Outlook.MailItem Then
                        ml = CType(c, Microsoft.Office.Interop.Outlook.MailItem)
                        With ml
                            subject = .Subject.Replace(":", "")
                            DropPath = System.IO.Path.GetTempPath
                            ' The temp file name is the subject with invalid characters removed
                            ' plus a millisecond timestamp, so two mails with the same subject do
                            ' not collide. The attachment is named subject & ".msg", and the temp
                            ' copy is deleted afterwards.
                            msgFile = System.IO.Path.Combine(DropPath, String.Join("", subject.Split(System.IO.Path.GetInvalidFileNameChars())) & "_" & Now.ToString("dd_MM_yy_HH_mm_ss_fff") & ".msg")
                            .SaveAs(msgFile, Microsoft.Office.Interop.Outlook.OlSaveAsType.olMSG)
                            fnAllega(subject & ".msg", msgFile, Nothing)

                            File.Delete(msgFile)
                        End With
                    End If
                Next
            ElseIf e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim filePieces() As String
                ' Each dropped path is attached under its own file name. The results of fnAllega
                ' are ignored, so no success message is shown here.
                filePieces = CType(e.Data.GetData(DataFormats.FileDrop), String())
                For Each s As String In filePieces
                    fnAllega(Path.GetFileName(s), s, Nothing)
                Next s
            ElseIf e.Data.GetDataPresent("FileGroupDescriptor") Then
                'estraggo il nome del file dal fileGroupDescriptor
                Dim fileName$
                ' Only one name and one FileContents stream are read, so a drop in this format
                ' attaches a single file.
                fileName = ndEstraiNomeFileDaFileDescriptor(e.Data.GetData("FileGroupDescriptor"))
                Dim data() As Byte = CType(e.Data.GetData("FileContents"), MemoryStream).ToArray
                fnAllega(fileName, data, Nothing)
            End If
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    ''' <summary>
    ''' Skips the first 76 characters, then cuts at the first null character. Example: "report.pdf"
    ''' followed by a null gives lnull 10 and keeps 10 characters. With no null, or a null in the
    ''' first position, the string is returned as it is.
    ''' </summary>
    Private Function ndEstraiNomeFileDaFileDescriptor(ByVal ms As MemoryStream) As String
        Dim s$ = _byteArray.ndToStr(ms.ToArray)
        s = Mid(s, 77)
        Dim lnull% = s.IndexOf(Chr(0))
        If lnull > 0 Then
            s = Mid(s, 1, lnull)
        End If
        Return s
    End Function
    '--->drag drop from outlook
    Private Sub dgvControl_DragOver( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs) _
        Handles dgvControl.DragOver
        ' Matches the CanFocus check in DragDrop, so the copy cursor appears only when a drop
        ' would be accepted.
        If CanFocus Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

#End Region

End Class
