' Fills a Word template with the data of one ddt record, chosen by the id given to the
' constructor. fnFillTemplate reads the header row and its article rows and turns them into a
' dictionary that maps placeholder keys such as "$data$" to text. ndCreaIndirizzo formats the
' address blocks for that dictionary. fnReplace then walks the document's shapes, and cercaValori
' picks the value whose key appears in each shape's alternative text. The publish and view members
' of the interface are empty.
Imports ns
Imports nsClient
Imports ZENLEVIO
Imports Word = Microsoft.Office.Interop.Word
Imports System.Collections.Generic


Public Class clsStampaDdt
    Implements clsDocGest.IPrintPublishViewWordDoc

    ''' <summary>
    ''' Key of the ddt row; it is concatenated into both queries in fnFillTemplate.
    ''' </summary>
    Private _id As Long

    Public Sub New(ByVal id As Long)
        _id = id
    End Sub

    Public Sub fnFillTemplate(doc As nsOffice.clsWordDoc) Implements clsDocGest.IPrintPublishViewWordDoc.fnFillTemplate
        Dim DR As DataRow
        Dim dt As DataTable
        Dim d As String
        Dim lista As String
        Dim valori As Dictionary(Of String, String)
        Dim mezzoTrasporto As enTrasportoACuraDi
        Dim causale As enCausaleTrasporto

        DR = nsClient.modAvvio.db.fnExeDR("Select D.* from ddt D where D.id=" & _id)
        ' Article rows are ordered by nRiga, so the goods list prints in row order.
        dt = nsClient.modAvvio.db.fnExeDT("Select DA.* from ddt_articoli DA where DA.id_padre=" & _id & " order by DA.nRiga")
        svuotaTestiNulli(DR)

        'Destinatario=Committente
        valori = New Dictionary(Of String, String)(New ndGen.clsCaseInsensitiveEqualityComparer)
        valori.Add("$des$", ndCreaIndirizzo(DR("desRagioneSociale"), DR("desProvincia"), DR("desIndirizzo"), DR("desNCivico"), DR("desComune"), DR("desCap"), DR("desCodiceFiscale"), DR("desPartitaIVA"), False))
        valori.Add("$data$", CDate(DR("data")).ToString("dd/MM/yyyy"))

        d = ""
        ' Builds "place, date", so a place "X" with no date gives "X, ". An empty place gives just
        ' the date, or "" when the date is also null.
        If DR.Item("luogoCompilazione") <> "" Then d = DR.Item("luogoCompilazione") & ", "
        If Not IsDBNull(DR.Item("dataCompilazione")) Then
            d &= CDate(DR.Item("dataCompilazione")).ToString("dd/MM/yyyy")
        End If
        valori.Add("$compilazione$", d)
        valori.Add("$mezzoTarga$", DR("mezzoTarga"))

        'trasportoACuraDi
        mezzoTrasporto = CType(DR.Item("ls_trasportoACuraDi"), enTrasportoACuraDi)
        ' Exactly one of the three markers gets "X" and the others get a space. An unlisted value
        ' throws before any shape is touched.
        If mezzoTrasporto = enTrasportoACuraDi.Mittente Then
            valori.Add("$trasMit$", "X")
            valori.Add("$trasDes$", " ")
            valori.Add("$trasVet$", " ")
        ElseIf mezzoTrasporto = enTrasportoACuraDi.Destinatario Then
            valori.Add("$trasMit$", " ")
            valori.Add("$trasDes$", "X")
            valori.Add("$trasVet$", " ")
        ElseIf mezzoTrasporto = enTrasportoACuraDi.Vettore Then
            valori.Add("$trasMit$", " ")
            valori.Add("$trasDes$", " ")
            valori.Add("$trasVet$", "X")
        Else
            Throw New Exception("Caso non gestito")
        End If

        'causale trasporto
        causale = CType(DR.Item("ls_causaleTrasporto"), enCausaleTrasporto)
        ' Same scheme for the transport reason: one "X" and one space, and any other value throws.
        If causale = enCausaleTrasporto.vendita Then
            valori.Add("$causVend$", "X")
            valori.Add("$causInt$", " ")
        ElseIf causale = enCausaleTrasporto.passaggioInterno Then
            valori.Add("$causVend$", " ")
            valori.Add("$causInt$", "X")
        Else
            Throw New Exception("Caso non gestito")
        End If
        valori.Add("$note$", DR.Item("note"))
        ' The carrier block passes True, so tax code and VAT number share one line. The recipient
        ' block above passes False and puts them on separate lines.
        valori.Add("$vet$", ndCreaIndirizzo(DR("traRagioneSociale"), DR("traProvincia"), DR("traIndirizzo"), DR("traNCivico"), DR("traComune"), DR("traCap"), DR("traCodiceFiscale"), DR("traPartitaIVA"), True))


        lista = ""
        ' Each article becomes article, TAB, unit, TAB, quantity, then Chr(11), a Word line break.
        ' A quantity of 2.5 prints as "2.5" (separators follow the current culture). The trailing
        ' Chr(11) is cut off, and no rows leaves "".
        If dt.Rows.Count > 0 Then
            For Each DR In dt.Rows
                lista &= DR.Item("articolo") & vbTab & DR.Item("unitaMisura") & vbTab & CDec(DR.Item("quantita")).ToString("#,0.####") & Chr(11)
            Next
            lista = Mid(lista, 1, Len(lista) - 1)
        End If

        valori.Add("$beni$", lista)
        fnReplace(doc.ndBase, valori)

    End Sub

    ''' <summary>
    ''' Joins with Chr(11): name; street plus ", number" when given; "cap comune (prov)"; then tax
    ''' code and VAT number. With both codes and cfPivaStessaRiga False, the result ends "Cod.fisc.
    ''' A", break, "Part. IVA B". Empty codes are omitted.
    ''' </summary>
    Private Function ndCreaIndirizzo(ragioneSociale As String, prov As String, ind As String, nCiv As String, comune As String, cap As String, cf As String, piva As String, cfPivaStessaRiga As Boolean) As String
        Dim ind1 As String

        ind1 = ""
        ind1 &= ragioneSociale & Chr(11)
        ind1 &= ind
        If nCiv <> "" Then ind1 &= ", " & nCiv
        ind1 &= Chr(11)
        ind1 &= cap & " " & comune & " (" & prov & ")" & Chr(11)
        If cf <> "" Then
            ind1 &= "Cod.fisc. " & cf
            If cfPivaStessaRiga Then
                ind1 &= "   "
            Else
                ind1 &= Chr(11)
            End If
        End If
        If piva <> "" Then ind1 &= "Part. IVA " & piva

        Return ind1
    End Function

    Private Sub fnReplace(docWord As Word.Document, ByVal valori As Dictionary(Of String, String))
        Dim shapes As Word.Shapes
        Dim count, i As Integer
        Dim s As String
        Dim val
        shapes = docWord.Shapes
        ' Word's Shapes collection is 1-based. The count is read once, and the loop only rewrites
        ' text, so the count stays valid.
        count = shapes.Count

        For i = 1 To count
            s = shapes.Item(i).AlternativeText
            ' A trailing carriage return is stripped from the alternative text before matching.
            ' Shapes with empty alternative text are skipped.
            If Right(s, 1) = vbCr Then
                s = Mid(s, 1, Len(s) - 1)
            End If
            If s <> "" Then
                val = cercaValori(s, valori)
                ' DBNull means no key matched, and that shape is left unchanged. An empty-string
                ' value still clears the shape's text.
                If Not IsDBNull(val) Then
                    shapes.Item(i).TextFrame.TextRange.Text = val
                End If
            End If
        Next i
    End Sub


    ''' <summary>
    ''' Returns the value of the first entry, in enumeration order, whose key occurs anywhere in the
    ''' text, comparing lowercased forms.
    ''' </summary>
    Private Function cercaValori(testo As String, valori As Dictionary(Of String, String)) As Object
        For Each kv As KeyValuePair(Of String, String) In valori
            If testo.ToLower.Contains(kv.Key.ToLower) Then
                Return kv.Value
            End If
        Next
        Return DBNull.Value

    End Function

    Public Sub fnFirstPublish(idDoc As Long) Implements clsDocGest.IPrintPublishViewWordDoc.fnFirstPublish

    End Sub

    Public Sub fnBeforeView(doc As nsOffice.clsWordDoc) Implements clsDocGest.IPrintPublishViewWordDoc.fnBeforeView

    End Sub

    Public Sub fnSecondPublish(idDoc As Long) Implements clsDocGest.IPrintPublishViewWordDoc.fnSecondPublish

    End Sub
End Class
