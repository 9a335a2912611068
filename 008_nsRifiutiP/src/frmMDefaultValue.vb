''' <summary>
''' Fills address fields from a municipality lookup: each browse-icon handler opens the municipality
''' search view, takes the returned id, finds that row in l.comuni and copies its postal code, name,
''' province, ISTAT codes and frazione into one of two field groups, slX or ulX.
''' </summary>
Public Class frmMDefaultValue
  Protected Overrides Sub fnInitialize()
    MyBase.fnInitialize()
  End Sub

  Private Sub slCAP_evIcoSfogliaClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles slCAP.evIcoSfogliaClick
    Dim idx As Long
    idx = modAvvio.app.frm.fnApriFormVista_Ricerca(GetType(frmVComuni), Nothing, Me)
    ' Only an id above zero counts as a selection; otherwise no field changes.
    If idx > 0 Then
      Dim obj() As DataRow
      obj = l.comuni.fnFind("id", idx.ToString, Nothing)
      ' Reads the first matching row, so fnFind must return at least one.
      Me.slCAP.Text = obj(0)("CAP")
      Me.slComune.Text = obj(0)("comune")
      Me.slProvincia.Text = obj(0)("provincia")
      Me.slIstatComune.Text = obj(0)("istatComune")
      Me.slIstatProvincia.Text = obj(0)("istatProvincia")
      Me.slIndirizzo.Text = obj(0)("frazione")
    End If
  End Sub

  ''' <summary>
  ''' Same lookup, filling the ul fields.
  ''' </summary>
  Private Sub ulCAP_evIcoSfogliaClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ulCAP.evIcoSfogliaClick
    Dim idx As Long
    idx = modAvvio.app.frm.fnApriFormVista_Ricerca(GetType(frmVComuni), Nothing, Me)
    If idx > 0 Then
      Dim obj() As DataRow
      obj = l.comuni.fnFind("id", idx.ToString, Nothing)
      Me.ulCAP.Text = obj(0)("CAP")
      Me.ulComune.Text = obj(0)("comune")
      Me.ulProvincia.Text = obj(0)("provincia")
      Me.ulIstatComune.Text = obj(0)("istatComune")
      Me.ulIstatProvincia.Text = obj(0)("istatProvincia")
      Me.ulIndirizzo.Text = obj(0)("frazione")
    End If
  End Sub

End Class
