' Adds Word printing to the base document manager. A template from the application's modelli
' folder is copied to a temporary document. An IPrintPublishViewWordDoc implementer fills it, and
' the copy is then protected, saved and shown in print preview. A handler for closed documents
' publishes a modified file and passes the new document id back to the implementer stored in the
' event's parameters.
Imports ns.nsOffice
Imports nsControls
Imports nsClient
Public Class clsDocGest
    Inherits nsClient.clsDocGest


    Public Sub fnPrintProtectWordDoc(ByVal threadControl As Control, _
                                     ByVal templateName As String, _
                                     ByVal par As IPrintPublishViewWordDoc)

        Dim templatePath As String
        Dim docPath As String

        ' templateName is a file name inside the modelli subfolder of the application path.
        templatePath = IO.Path.Combine(modAvvio.app.path, "modelli\" & templateName)
        docPath = modAvvio.app.doc.fnCreateTempDoc(templatePath, False)


        Dim app As New clsWordApp(False)
        Dim doc As clsWordDoc

        doc = app.fnOpenDoc(docPath, False)
        par.fnFillTemplate(doc)


        ' Protection allows only comments and uses an empty password, and it is applied before
        ' saving.
        doc.fnProtect(Word.WdProtectionType.wdAllowOnlyComments, True, "")
        doc.fnSave()

        doc.ndVisibleApp = True
        doc.fnPrintPreview()

    End Sub

    Private Sub openDoc_evClosed(ByVal sender As Object, ByVal e As clsDocOpen.clsClosedPar)

        If e.isModified Then

            Dim newIdDoc As Long = app.doc.fnPublishDoc(IO.Path.GetFileName(e.fileName), True, e.fileName)
            Dim par As clsDocGest.IPrintPublishViewWordDoc
            ' The implementer is fetched from the event's parameter list by the key
            ' "IPrintPublishViewWordDoc".
            par = e.lstPar("IPrintPublishViewWordDoc")
            par.fnSecondPublish(newIdDoc)

        End If

    End Sub

    Public Interface IPrintPublishViewWordDoc

        Sub fnFillTemplate(ByVal doc As clsWordDoc)
        Sub fnFirstPublish(ByVal idDoc As Long)
        Sub fnBeforeView(ByVal doc As clsWordDoc)
        Sub fnSecondPublish(ByVal idDoc As Long)

    End Interface

End Class
