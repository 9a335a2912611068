Imports Xunit

''' <summary>Amministrazione > Dati azienda: the one defaultValue row, with the CAP pickers.</summary>
<Collection("client")>
Public Class DatiAziendaTests
    ''' <summary>
    ''' The client fixture shared through the "client" collection.
    ''' </summary>
    Private c As ClientFixture
    Public Sub New(c As ClientFixture)
        Me.c = c
    End Sub

    <Fact>
    Public Sub DatiAzienda_SavedWithTheCapPicker_ReadBackOnReopen()
        Dim rs As String = "Ecologia Prova " & Now.Ticks Mod 1000000
        Dim f = fnAvvia(c, "Amministratore", "admin")
        ' The defaultValue row is read before anything changes so the Finally block can write it
        ' back; the test treats that table as holding one row.
        Dim prima As DataRow = nsClient.modAvvio.db.fnExeDR("select * from defaultValue")
        ' Try/Finally restores the row even when an assertion inside fnSalvaERileggi fails.
        Try
            fnSalvaERileggi(f, rs)
        Finally
            ' the one row is shared with the other tests: put back as it was
            Using cmd As New SqlClient.SqlCommand
                ' Every column except id is written back through a parameter named after it. For
                ' example, columns id, ragioneSociale and slCAP give "update defaultValue set
                ' ragioneSociale = @ragioneSociale, slCAP = @slCAP where id = @id". The values are
                ' those read before the test.
                Dim cols = prima.Table.Columns.Cast(Of DataColumn).Where(Function(k) k.ColumnName <> "id").Select(Function(k) k.ColumnName).ToList
                cmd.CommandText = "update defaultValue set " & String.Join(", ", cols.Select(Function(k) k & " = @" & k)) & " where id = @id"
                For Each k In cols.Concat({"id"})
                    cmd.Parameters.AddWithValue("@" & k, prima(k))
                Next
                nsClient.modAvvio.db.fnExeNonQuery(cmd)
            End Using
        End Try
    End Sub

    Private Sub fnSalvaERileggi(f As Form, rs As String)
        ' The steps run in queue order, each once its form type is the topmost modal form. The
        ' form's slCAP browse opens the comune picker. The third step meets the same form again,
        ' but only after the first step's browse click has returned, because the form stays in
        ' inCorso until then.
        Dim d As New clsDialoghi
        d.Passo(Of nsRifiutiP.frmMDefaultValue)(Sub(m)
                                                    fnScrivi(m, "ragioneSociale", rs)
                                                    fnScrivi(m, "codiceFiscale", "RSSMRA80A01H501U")
                                                    fnScrivi(m, "partitaIVA", "01234567890")
                                                    fnScrivi(m, "autAlbo", "MI/123")
                                                    fnScrivi(m, "autAlboData", "15/03/2020")
                                                    fnSfoglia(m, "slCAP")
                                                End Sub)
        d.Passo(Of nsRifiutiP.frmVComuni)(Sub(v) fnDoppioClick(v, "comune", "Milano"))
        d.Passo(Of nsRifiutiP.frmMDefaultValue)(Sub(m)
                                                    fnScrivi(m, "slIndirizzo", "Via Dante")
                                                    fnScrivi(m, "slNCivico", "7")
                                                    fnSfoglia(m, "ulCAP")
                                                End Sub)
        d.Passo(Of nsRifiutiP.frmVComuni)(Sub(v) fnDoppioClick(v, "comune", "Torino"))
        d.Passo(Of nsRifiutiP.frmMDefaultValue)(Sub(m)
                                                    fnScrivi(m, "ulIndirizzo", "Corso Francia")
                                                    ' Saving inside the last step closes the form, so
                                                    ' the btnDatiAzienda click returns and Esegui can
                                                    ' end with its queue empty.
                                                    Assert.Empty(fnSalva(m))
                                                End Sub)
        d.Esegui(Sub() fnClick(f, "btnDatiAzienda"))
        ' No message box appeared anywhere in the five steps.
        Assert.Empty(d.messaggi)

        Dim r As DataRow = nsClient.modAvvio.db.fnExeDR("select * from defaultValue")
        Assert.Equal(rs, r("ragioneSociale"))
        Assert.Equal("20121", r("slCAP"))
        Assert.Equal("Milano", r("slComune"))
        Assert.Equal("015146", r("slIstatComune"))
        Assert.Equal("Via Dante", r("slIndirizzo"))
        Assert.Equal("10121", r("ulCAP"))
        Assert.Equal("TO", r("ulProvincia"))
        ' The date typed as 15/03/2020 is stored as 15 March 2020, so the field reads the day
        ' first.
        Assert.Equal(New Date(2020, 3, 15), CDate(r("autAlboData")))

        ' opened again: what was saved is shown
        Dim visto As New Dictionary(Of String, String)
        ' A second run: its single step reads the shown fields and cancels. Values are copied into
        ' visto because the form is gone once Esegui returns.
        d = New clsDialoghi
        d.Passo(Of nsRifiutiP.frmMDefaultValue)(Sub(m)
                                                    For Each k In {"ragioneSociale", "partitaIVA", "autAlboData", "slCAP", "slComune", "slProvincia", "slIndirizzo", "ulComune", "ulIndirizzo"}
                                                        visto(k) = fnTestoCampo(m, k)
                                                    Next
                                                    m.bttAnnulla.PerformClick()
                                                End Sub)
        d.Esegui(Sub() fnClick(f, "btnDatiAzienda"))
        Assert.Equal(rs, visto("ragioneSociale"))
        Assert.Equal("01234567890", visto("partitaIVA"))
        ' The stored date is shown back in the same day-first form it was typed in.
        Assert.Equal("15/03/2020", visto("autAlboData"))
        Assert.Equal("20121", visto("slCAP"))
        Assert.Equal("Milano", visto("slComune"))
        Assert.Equal("MI", visto("slProvincia"))
        Assert.Equal("Via Dante", visto("slIndirizzo"))
        Assert.Equal("Torino", visto("ulComune"))
        Assert.Equal("Corso Francia", visto("ulIndirizzo"))
    End Sub
End Class
