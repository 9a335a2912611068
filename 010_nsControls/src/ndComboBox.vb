''' <summary>
''' Campo a scelta da una lista (setList): salva la colonna colValue ("id") della riga scelta e mostra
''' colDisplay; la prima voce è vuota (nessun valore).
''' </summary>
Public Class ndComboBox
    Inherits ndControlloSingolo

    Private WithEvents cmb As New ComboBox

    ''' <summary>Voce della tendina.</summary>
    Private Class clsVoce
        Public valore As Object
        Public testo As String
        Public Sub New(ByVal valore As Object, ByVal testo As String)
            Me.valore = valore
            Me.testo = testo
        End Sub
        Public Overrides Function ToString() As String
            Return testo
        End Function
    End Class

    Public Sub New()
        MyBase.New()
        cmb.DropDownStyle = ComboBoxStyle.DropDownList
        Controls.Add(cmb)
        fnLayout()
    End Sub

    Protected Overrides ReadOnly Property editor As Control
        Get
            Return cmb
        End Get
    End Property

    ''' <summary>
    ''' Voci dalla lista: filtro (espressione DataTable) e orderBy (es. "rda,id") scelgono e ordinano le
    ''' righe; colValue Nothing vuol dire "id" (colDisplay per una lista che salva il valore mostrato); gli argomenti booleani non sono usati.
    ''' </summary>
    Public Sub setList(ByVal lista As clsSourceControlList, ByVal blnValoreId As Boolean, ByVal colDisplay As String, ByVal filtro As ns.iFilter, ByVal colValue As Object, ByVal orderBy As String, ByVal blnAltro As Boolean, ByVal blnAltro2 As Boolean)
        fnSetList(lista, colDisplay, filtro, colValue, orderBy)
        inMostra = True
        Try
            cmb.Items.Clear()
            cmb.Items.Add(New clsVoce(DBNull.Value, ""))
            For Each r As DataRow In fnRigheLista()
                cmb.Items.Add(New clsVoce(r(Me.colValue), fnFormat(r(colDisplay))))
            Next
        Finally
            inMostra = False
        End Try
        fnMostra()
    End Sub

    Protected Overrides Sub fnMostra()
        inMostra = True
        Try
            cmb.SelectedIndex = -1
            For i As Integer = 0 To cmb.Items.Count - 1
                If fnFormat(DirectCast(cmb.Items(i), clsVoce).valore) = fnFormat(_value) Then cmb.SelectedIndex = i : Exit For
            Next
        Finally
            inMostra = False
        End Try
    End Sub

    Protected Overrides Sub fnImpostaEditabile(ByVal editabile As Boolean)
        cmb.Enabled = editabile
    End Sub

    Private Sub cmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmb.SelectedIndexChanged
        If inMostra OrElse cmb.SelectedItem Is Nothing Then Exit Sub
        fnNuovoValore(DirectCast(cmb.SelectedItem, clsVoce).valore)
    End Sub
End Class
