' Fills a Word template for one record of the formulari table, chosen by the id given to the
' constructor, together with producer data from the first row of defaultValue. fnFillTemplate
' reads both rows, adds their text fields, formatted dates and quantities, address lines and
' "X"/space checkbox markers to a dictionary keyed by placeholders. fnReplace then visits every
' shape of the document, and cercaValori picks the value whose key occurs in the shape's
' alternative text, writing it into the shape. The publish and view members of the interface are
' empty.
Imports ns
Imports nsClient
Imports Word = Microsoft.Office.Interop.Word
Imports System.Collections.Generic

Public Class clsStampaFormulario
    Implements clsDocGest.IPrintPublishViewWordDoc

    ''' <summary>
    ''' Key of the formulari row; it is concatenated into the query in fnFillTemplate.
    ''' </summary>
    Private _idFormulari As Long

    Public Sub New(ByVal idFormulari As Long)
        _idFormulari = idFormulari
    End Sub

    '******************************************************************************
    Public Sub fnFillTemplate(ByVal doc As ns.nsOffice.clsWordDoc) Implements clsDocGest.IPrintPublishViewWordDoc.fnFillTemplate
        Dim DRformulario As DataRow
        Dim DRProduttore As DataRow
        Dim valori As Dictionary(Of String, String)
        Dim idx As Integer
        Dim d As String
        Dim classeP As String

        DRProduttore = nsClient.modAvvio.db.fnExeDR("Select Top 1 * from defaultValue")
        ' Left joins to _list on list name and code add the text descriptions of physical state
        ' and hazard class. When no list entry matches, the row is still returned and the
        ' description column is null.
        DRformulario = nsClient.modAvvio.db.fnExeDR("Select F.*,Lsf.value as statoFisicoDesc,Lcp.value as classePericolositaDesc from formulari F " _
                        & "left join _list Lsf on Lsf.nameList='statoFisico' and Lsf.code=F.statoFisico " _
                        & "left join _list Lcp on Lcp.nameList='classePericolosita' and Lcp.code=F.classePericolosita where F.id=" & _idFormulari)
        svuotaTestiNulli(DRProduttore, DRformulario)

        ' Dictionary.Add throws on a repeated key, so each placeholder must be added once along
        ' every path below.
        valori = New Dictionary(Of String, String)(New ndGen.clsCaseInsensitiveEqualityComparer)
        'produttore
        valori.Add("$proRagioneSociale$", DRProduttore.Item("ragioneSociale"))
        valori.Add("$proCodiceFiscale$", DRProduttore.Item("codiceFiscale"))
        valori.Add("$proAutAlbo$", DRProduttore.Item("autAlbo"))
        valori.Add("$proAutAlboData$", _object.nvl(DRProduttore.Item("autAlboData"), ""))
        'formulario
        valori.Add("$nFormulario$", DRformulario.Item("nFormulario"))
        valori.Add("$dataFormulario$", _object.nvl(DRformulario.Item("dataFormulario"), ""))
        'destinatario
        valori.Add("$desRagioneSociale$", DRformulario.Item("desRagioneSociale"))
        valori.Add("$desCodiceFiscale$", DRformulario.Item("desCodiceFiscale"))
        valori.Add("$desAutAlbo$", DRformulario.Item("desAutAlbo"))
        valori.Add("$desAutAlboData$", _object.nvl(DRformulario.Item("desAutAlboData"), ""))
        'trasportatore
        valori.Add("$traRagioneSociale$", DRformulario.Item("traRagioneSociale"))
        valori.Add("$traCodiceFiscale$", DRformulario.Item("traCodiceFiscale"))
        valori.Add("$traAutAlbo$", DRformulario.Item("traAutAlbo"))
        valori.Add("$traAutAlboData$", _object.nvl(DRformulario.Item("traAutAlboData"), ""))
        valori.Add("$traStabilimento$", DRformulario.Item("traStabilimento"))
        valori.Add("$descrizioneCer$", DRformulario.Item("descrizioneCer"))
        valori.Add("$CER$", DRformulario.Item("CER"))
        valori.Add("$nColli$", _object.nvl(DRformulario.Item("nColli"), ""))
        valori.Add("$codAttivitaDest$", DRformulario.Item("codAttivitaDest"))
        valori.Add("$carChimicoFisiche$", DRformulario.Item("carChimicoFisiche"))
        valori.Add("$percorso$", DRformulario.Item("percorso"))
        valori.Add("$traCognomeNome$", DRformulario.Item("traCognomeNome"))
        valori.Add("$traTarga$", DRformulario.Item("traTarga"))
        valori.Add("$traTargaRimorchio$", DRformulario.Item("traTargaRimorchio"))

        ' A start time prints date and time as "dd/MM/yyyy      HH.mm", with the spaces kept in
        ' the pattern. A null prints as "".
        If IsDBNull(DRformulario.Item("traDataInizioTrasporto")) Then
            d = ""
        Else
            d = CDate(DRformulario.Item("traDataInizioTrasporto")).ToString("dd/MM/yyyy      HH.mm")
        End If
        valori.Add("$traDataInizioTrasporto$", d)

        valori.Add("$statoFisicoDesc$", DRformulario.Item("statoFisicoDesc"))

        'calcola indirizzo produttore
        If DRProduttore.Item("ragioneSociale") <> "" Then
            valori.Add("$proIndirizzo$", calcolaIndirizzo(DRProduttore.Item("ulIndirizzo"), DRProduttore.Item("ulNCivico"), DRProduttore.Item("ulCAP"), DRProduttore.Item("ulComune"), DRProduttore.Item("ulProvincia")))
        Else
            valori.Add("$proIndirizzo$", "")
        End If

        'calcola indirizzo destinatario
        If DRformulario.Item("desRagioneSociale") <> "" Then
            valori.Add("$desIndirizzo$", calcolaIndirizzo(DRformulario.Item("desIndirizzo"), DRformulario.Item("desNCivico"), DRformulario.Item("desCAP"), DRformulario.Item("desComune"), DRformulario.Item("desProvincia")))
        Else
            valori.Add("$desIndirizzo$", "")
        End If

        'calcola indirizzo trasportatore
        If DRformulario.Item("traRagioneSociale") <> "" Then
            valori.Add("$traIndirizzo$", calcolaIndirizzo(DRformulario.Item("traIndirizzo"), DRformulario.Item("traNCivico"), DRformulario.Item("traCAP"), DRformulario.Item("traComune"), DRformulario.Item("traProvincia")))
        Else
            valori.Add("$traIndirizzo$", "")
        End If

        'trasportatore X conto proprio
        If DRformulario.Item("traContoProprio") = True Then
            valori.Add("$traContoProprio$", "X")
        Else
            valori.Add("$traContoProprio$", " ")
        End If

        If DRformulario.Item("normativaADR") Then
            valori.Add("$adrSI$", "X")
            valori.Add("$adrNO$", " ")
        Else
            valori.Add("$adrSI$", " ")
            valori.Add("$adrNO$", "X")
        End If

        valori.Add("$annotazioni$", Trim(DRformulario.Item("annotazioni")).Replace(vbCrLf, vbCrLf))

        'smaltimento/recupero
        If CStr(DRformulario.Item("codAttivitaDest")).StartsWith("D", StringComparison.OrdinalIgnoreCase) Then
            valori.Add("$smal$", "X")
            valori.Add("$rec$", " ")
        Else
            If CStr(DRformulario.Item("codAttivitaDest")).StartsWith("R", StringComparison.OrdinalIgnoreCase) Then
                valori.Add("$smal$", " ")
                valori.Add("$rec$", "X")
            Else
                valori.Add("$smal$", " ")
                valori.Add("$rec$", " ")
            End If
        End If


        'classe pericolosita
        classeP = ""
        If Not IsDBNull(DRformulario("classePericolositaDesc")) Then
            classeP = DRformulario("classePericolositaDesc")
            idx = classeP.IndexOf(" ")
            If idx > -1 Then classeP = classeP.Substring(0, idx)
        End If
        valori.Add("$classePericolositaDesc$", classeP)

        'Quantita in kg
        If Not IsDBNull(DRformulario("quantitaKg")) Then
            valori.Add("$Kg$", "X")
            valori.Add("$quantitaKg$", CDec(DRformulario("quantitaKg")).ToString("#,0.######"))
        Else
            valori.Add("$Kg$", " ")
            valori.Add("$quantitaKg$", "")
        End If

        'Quantita in lt
        If Not IsDBNull(DRformulario("quantitaLitri")) Then
            valori.Add("$Litri$", "X")
            valori.Add("$quantitaLitri$", CDec(DRformulario("quantitaLitri")).ToString("#,0.######"))
        Else
            valori.Add("$Litri$", " ")
            valori.Add("$quantitaLitri$", "")
        End If

        'Peso da verificare
        If DRformulario("pesoDaVerificare") = True Then
            valori.Add("$pesoDaVerificare$", "X")
        Else
            valori.Add("$pesoDaVerificare$", " ")
        End If

        'Stato fisico
        Select Case Val(_object.nvl(DRformulario("statoFisico"), ""))
            Case 1
                valori.Add("$statoFisico1$", "X")
                valori.Add("$statoFisico2$", " ")
                valori.Add("$statoFisico3$", " ")
                valori.Add("$statoFisico4$", " ")
            Case 2
                valori.Add("$statoFisico1$", " ")
                valori.Add("$statoFisico2$", "X")
                valori.Add("$statoFisico3$", " ")
                valori.Add("$statoFisico4$", " ")
            Case 3
                valori.Add("$statoFisico1$", " ")
                valori.Add("$statoFisico2$", " ")
                valori.Add("$statoFisico3$", "X")
                valori.Add("$statoFisico4$", " ")
            Case 4
                valori.Add("$statoFisico1$", " ")
                valori.Add("$statoFisico2$", " ")
                valori.Add("$statoFisico3$", " ")
                valori.Add("$statoFisico4$", "X")
            Case Else
                valori.Add("$statoFisico1$", " ")
                valori.Add("$statoFisico2$", " ")
                valori.Add("$statoFisico3$", " ")
                valori.Add("$statoFisico4$", " ")
        End Select


        ' Every placeholder is added before this call; shapes whose alternative text matches no
        ' key keep their template text.
        fnReplace(doc.ndBase, valori)

    End Sub

    '******************************************************************************
    Private Sub fnReplace(docWord As Word.Document, ByVal valori As Dictionary(Of String, String))
        Dim shapes As Word.Shapes
        Dim count, i As Integer
        Dim s As String
        Dim val
        shapes = docWord.Shapes
        count = shapes.Count

        ' Iterates the 1-based Shapes collection. A trailing carriage return is removed from the
        ' alternative text, and shapes with empty text are skipped.
        For i = 1 To count
            s = shapes.Item(i).AlternativeText
            If Right(s, 1) = vbCr Then
                s = Mid(s, 1, Len(s) - 1)
            End If
            If s <> "" Then
                val = cercaValori(s, valori)
                ' DBNull marks no match. An empty-string value still replaces the shape text.
                If Not IsDBNull(val) Then
                    shapes.Item(i).TextFrame.TextRange.Text = val
                End If
            End If
        Next i
    End Sub


    ''' <summary>
    ''' Returns the value of the first entry, in enumeration order, whose key is contained in the
    ''' lowercased text, or DBNull when none is.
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
