''' <summary>
''' Opens the list and edit forms: a list form as an MDI child, a dialog or a search dialog that
''' returns the picked id; an edit form on a record that it reads, creates or copies through the
''' server.
''' </summary>
Public Class clsFormGest

    ''' <summary>
    ''' Creates the form of type tipo, which has to convert to frmModelloVista or the assignment
    ''' throws, puts parametro in its settings s and shows it through fnMostra; when showDialog is
    ''' False the form is returned still open, so the caller can keep working with it.
    ''' </summary>
    Public Function fnApriFormVista(ByVal mdiParent As Form, ByVal tipo As Type, ByVal parametro As Object, ByVal owner As Form, ByVal showDialog As Boolean) As frmModelloVista
        Dim frm As frmModelloVista = Activator.CreateInstance(tipo)
        frm.s.parametro = parametro
        fnMostra(frm, mdiParent, owner, showDialog)
        Return frm
    End Function

    ''' <summary>
    ''' The list form as a search dialog: the id of the record picked, or -1 when none is.
    ''' </summary>
    Public Function fnApriFormVista_Ricerca(ByVal tipo As Type, Optional ByVal parametro As Object = Nothing, Optional ByVal owner As IWin32Window = Nothing) As Long
        ' Same search dialog with no filter on the grid.
        Return fnApriFormVista_Ricerca(tipo, parametro, Nothing, owner)
    End Function

    Public Function fnApriFormVista_Ricerca(ByVal tipo As Type, ByVal parametro As Object, ByVal flt As ns.iFilter, ByVal owner As IWin32Window) As Long
        ' The flags and the filter go into s before ShowDialog, so the form has them when it
        ' loads; Using disposes the form only after the selected id has been read from its grid.
        Using frm As frmModelloVista = Activator.CreateInstance(tipo)
            frm.s.blnFormRicerca = True
            frm.s.fltFormRicerca = flt
            frm.s.parametro = parametro
            ' Only OK on a form that has a grid yields an id; Cancel, closing the window or a form
            ' without dgv all give -1.
            If frm.ShowDialog(owner) = DialogResult.OK AndAlso Not IsNothing(frm.dgv) Then Return frm.dgv.getSelectedId
            Return -1
        End Using
    End Function

    ''' <summary>
    ''' The server builds the new record of table tab from the parameters (an empty dictionary when
    ''' lstPar is Nothing); the form opens as nuovo and never read-only.
    ''' </summary>
    Public Function fnApriFormMod_Nuovo(ByVal tab As String, ByVal tipo As Type, ByVal lstPar As Dictionary(Of String, Object), ByVal dataSync As nsControls.iDataSync, ByVal owner As Form, ByVal showDialog As Boolean, ByVal lstParClient As Dictionary(Of String, Object)) As frmModelloMod
        Dim frm As frmModelloMod = Activator.CreateInstance(tipo)
        Dim ris = modAvvio.RO.fnNewRecord(tab, True, fnPar(lstPar))
        Return fnApriFormMod(frm, ris.dati, ris.datiInfo, frmModelloMod.enTipoOperazione.nuovo, False, lstPar, dataSync, owner, showDialog, lstParClient)
    End Function

    ''' <summary>
    ''' Reads record id of tab from the server and opens it as modifica; readOnly reaches the form's
    ''' ndReadOnly unchanged.
    ''' </summary>
    Public Function fnApriFormMod_Modifica(ByVal tab As String, ByVal id As Long, ByVal tipo As Type, ByVal [readOnly] As Boolean, ByVal lstPar As Dictionary(Of String, Object), ByVal dataSync As nsControls.iDataSync, ByVal owner As Form, ByVal showDialog As Boolean, ByVal lstParClient As Dictionary(Of String, Object)) As frmModelloMod
        Dim frm As frmModelloMod = Activator.CreateInstance(tipo)
        Dim ris = modAvvio.RO.fnReadRecord(tab, id, fnPar(lstPar))
        Return fnApriFormMod(frm, ris.dati, ris.datiInfo, frmModelloMod.enTipoOperazione.modifica, [readOnly], lstPar, dataSync, owner, showDialog, lstParClient)
    End Function

    ''' <summary>
    ''' The same edit form with no data sync to notify.
    ''' </summary>
    Public Function fnApriFormMod_Modifica(ByVal tab As String, ByVal id As Long, ByVal tipo As Type, ByVal [readOnly] As Boolean, ByVal lstPar As Dictionary(Of String, Object), ByVal owner As Form, ByVal showDialog As Boolean, ByVal lstParClient As Dictionary(Of String, Object)) As frmModelloMod
        Return fnApriFormMod_Modifica(tab, id, tipo, [readOnly], lstPar, Nothing, owner, showDialog, lstParClient)
    End Function

    ''' <summary>
    ''' The server returns a copy of record id, which the form opens as duplica and never read-only;
    ''' by default it is not a dialog and has no client parameters.
    ''' </summary>
    Public Function fnApriFormMod_Duplica(ByVal tab As String, ByVal id As Long, ByVal tipo As Type, ByVal lstPar As Dictionary(Of String, Object), ByVal dataSync As nsControls.iDataSync, ByVal owner As Form, Optional ByVal showDialog As Boolean = False, Optional ByVal lstParClient As Dictionary(Of String, Object) = Nothing) As frmModelloMod
        Dim frm As frmModelloMod = Activator.CreateInstance(tipo)
        Dim ris = modAvvio.RO.fnCopyRecord(tab, id, fnPar(lstPar))
        Return fnApriFormMod(frm, ris.dati, ris.datiInfo, frmModelloMod.enTipoOperazione.duplica, False, lstPar, dataSync, owner, showDialog, lstParClient)
    End Function

    ''' <summary>
    ''' Turns Nothing into an empty dictionary, so neither the server calls nor frm.s.lstPar get
    ''' Nothing; a dictionary that is passed is returned as the same instance, so what the form
    ''' changes in it the caller also sees.
    ''' </summary>
    Private Function fnPar(ByVal lstPar As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
        If IsNothing(lstPar) Then Return New Dictionary(Of String, Object)
        Return lstPar
    End Function

    ''' <summary>
    ''' Shared by the three edit openings: every setting is placed in s before the form is shown,
    ''' and mdiParent is passed as Nothing so fnMostra takes it from owner.
    ''' </summary>
    Private Function fnApriFormMod(ByVal frm As frmModelloMod, ByVal dati As ns.nsDB.clsDati, ByVal datiInfo As nsServer.clsFunzioniCustom.clsInfoTabellaRis, ByVal tipoOperazione As frmModelloMod.enTipoOperazione, ByVal [readOnly] As Boolean, ByVal lstPar As Dictionary(Of String, Object), ByVal dataSync As nsControls.iDataSync, ByVal owner As Form, ByVal showDialog As Boolean, ByVal lstParClient As Dictionary(Of String, Object)) As frmModelloMod
        frm.s.dati = dati
        frm.s.datiInfo = datiInfo
        frm.s.lstPar = fnPar(lstPar)
        frm.s.lstParClient = lstParClient
        frm.s.ndTipoOperazione = tipoOperazione
        frm.s.ndReadOnly = [readOnly]
        ' A dataSync is added to the form's list only when given; without one the list stays as
        ' the form built it.
        If Not IsNothing(dataSync) Then frm.s.lstDataSync.Add(dataSync)
        fnMostra(frm, Nothing, owner, showDialog)
        Return frm
    End Function

    ''' <summary>
    ''' A dialog of its owner, or a child of the MDI window of its owner.
    ''' </summary>
    Private Sub fnMostra(ByVal frm As Form, ByVal mdiParent As Form, ByVal owner As Form, ByVal showDialog As Boolean)
        ' A dialog ignores mdiParent and blocks until closed.
        If showDialog Then
            frm.ShowDialog(owner)
            Return
        End If
        ' With owner an MDI container the form goes into owner itself; with owner an MDI child it
        ' goes into that child's container; with an owner that is neither, MdiParent is Nothing
        ' and the form opens as a separate window.
        If IsNothing(mdiParent) AndAlso Not IsNothing(owner) Then mdiParent = If(owner.IsMdiContainer, owner, owner.MdiParent)
        ' The container check also covers an mdiParent passed in directly that is not a container:
        ' the form is then shown on its own instead of failing.
        If Not IsNothing(mdiParent) AndAlso mdiParent.IsMdiContainer Then frm.MdiParent = mdiParent
        frm.Show()
    End Sub
End Class
