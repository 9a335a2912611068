Imports nsControls

''' <summary>Sorgenti dati e griglia lista.</summary>
Public Class ListaTests

    ''' <summary>
    ''' Builds a three-row table with a Long id and a name column, where two of the three names
    ''' begin with the prefix the filter test types, so that filter keeps exactly two rows.
    ''' </summary>
    Private Shared Function fnTabella() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("id", GetType(Long))
        dt.Columns.Add("ragioneSociale", GetType(String))
        dt.Rows.Add(1, "Rossi srl")
        dt.Rows.Add(2, "Bianchi spa")
        dt.Rows.Add(3, "Rossetti snc")
        Return dt
    End Function

    <Fact>
    Public Sub sorgenteApplicaFiltroEOrdinamento()
        Dim ds As New clsDataSourceDT
        ds.fnAssocia(fnTabella())
        Dim flt As New ndTextBoxFilter With {.ndNomeCampo = "ragioneSociale", .ndTipoFiltro = ndTextBoxFilter.enTipoFiltro.Inizio}
        Dim cambi As Integer = 0
        ' The handler is the only link from the filter box to the data source: it passes the box
        ' and its current ndFilter to setFilter, and counts how many times the event fires.
        AddHandler flt.evFilterChanged, Sub(s, e)
                                            ds.setFilter(s, s.ndFilter)
                                            cambi += 1
                                        End Sub
        flt.Text = "Ros"
        ' The order is set after the filter, and fnRefresh then applies both; in descending order
        ' the id-1 name comes before the id-3 name because they first differ at their fifth
        ' letter, where 'i' sorts after 'e'.
        ds.setOrderBy("ragioneSociale desc")
        ds.fnRefresh()
        ' Only one Text change has happened so far; the later change to an empty text comes after
        ' this check.
        Assert.Equal(1, cambi)
        Assert.Equal(2, ds.ndDt.Rows.Count)
        Assert.Equal("Rossi srl", ds.ndDt.Rows(0)("ragioneSociale"))
        Assert.Equal("Rossetti snc", ds.ndDt.Rows(1)("ragioneSociale"))

        ' An empty text fires the event again, and the test expects the empty filter to let all
        ' three rows back in.
        flt.Text = ""
        ds.fnRefresh()
        Assert.Equal(3, ds.ndDt.Rows.Count)
    End Sub

    <Fact>
    Public Sub grigliaListaSelezioneEValori()
        Using f As New Form
            Dim g As New ndGriglia
            f.Controls.Add(g)
            f.Show()
            ' BuildUp fills the grid's dependencies from the container in ns._Modulo.ui, and its p
            ' member is then used as the grid logic.
            Dim dgv As clsGriglia = Unity.UnityContainerExtensions.BuildUp(Of ndGriglia)(ns._Modulo.ui, g).p
            Dim ds As New clsDataSourceDT
            ds.fnAssocia(fnTabella())
            dgv.ndDataSource = ds
            Dim cambi As Integer = 0
            AddHandler dgv.evDataChanged, Sub(s, e) cambi += 1
            ' The test expects fnInitialize, setOrderBy and fnRefresh together to raise
            ' evDataChanged once.
            dgv.fnInitialize(True)
            dgv.setOrderBy(False, "ragioneSociale")
            dgv.fnRefresh()
            Assert.Equal(1, cambi)
            Assert.Equal(3, dgv.fnCount)
            Assert.False(g.Columns("id").Visible)
            ' In ascending name order, row 0 is the row with id 2, whose name starts with B and so
            ' sorts first; row 1 is the id-3 row.
            g.CurrentCell = g.Rows(0).Cells("ragioneSociale")
            Assert.Equal(2L, dgv.getSelectedId)
            Assert.Equal(0, dgv.getSelectedRowIndex)
            Assert.Equal("Rossetti snc", dgv.getValue(1, "ragioneSociale"))
            ' A delete of id 2 coming through iDataSync is expected to raise evDataChanged once
            ' more, while getSelectedId still reports the deleted id 2.
            DirectCast(ds, iDataSync).fnDataSync(enDataSyncType.elimina, 2)
            Assert.Equal(2, cambi)
            Assert.Equal(2L, dgv.getSelectedId)
            f.Close()
        End Using
    End Sub
End Class
