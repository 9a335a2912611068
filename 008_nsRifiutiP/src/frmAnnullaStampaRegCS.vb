' Lets the user cancel the printed load/unload register for a chosen year, starting from a given
' registration number. On load, a one-row DataTable is built and bound to the two input controls.
' The confirm button validates that row and passes its year and starting number to
' annullaOperazioni. annullaOperazioni then changes the database in three steps inside one
' transaction.
Imports nsControls.modUtility
Imports ns.nsDB.modDB
Imports ns._object
Imports nsControls
Imports nsClient
Imports System.Data.SqlClient
Imports System.Data.SqlDbType

Public Class frmAnnullaStampaRegCS
    ''' <summary>
    ''' Holds the single row whose "anno" and "daN" columns back the two input controls.
    ''' </summary>
    Dim dt As New DataTable

    Private Sub frmDownload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dt.Columns.Add("anno", GetType(Integer))
        dt.Columns.Add("daN", GetType(Integer))

        Dim dr As DataRow = dt.NewRow
        ' The year defaults to the year of the latest registered formulari date, or to today's
        ' date when no registration exists.
        Dim data As Date = nvl(db.fnExeScalar("Select Max(dataRegistrazione) from formulari where nRegistrazione is not null"), Now.Date)
        dr("anno") = data.Year
        dt.Rows.Add(dr)

        Dim d As New ns.nsDB.clsDati("stampa", Nothing)

        ' The controls read and write row 0 of this record list, so both bindings below use index
        ' 0.
        d.lstRecord.Add(dt.Rows(0))

        anno.fnInitialize(d, Nothing)
        anno.fnAssocia(d, "stampa", 0, -1)
        anno.setValoriIniziali()
        anno.ndObbligatorio = True
        anno.ndAggAutomatico = True
        anno.fnAggiornaAspetto(enAggiornaAspetto.Libero)
        ' The year cannot be typed; the starting number can.
        anno.ndDigitazioneConsentita = False

        daN.fnInitialize(d, Nothing)
        daN.fnAssocia(d, "stampa", 0, -1)
        daN.setValoriIniziali()
        daN.ndObbligatorio = True
        daN.ndAggAutomatico = True
        daN.fnAggiornaAspetto(enAggiornaAspetto.Libero)

    End Sub

    Private Sub btnAnnullaStampa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnullaStampa.Click

        If MsgBox("Sicuro di voler annullare la stampa del registro di carico/scarico?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question, "Attenzione") <> MsgBoxResult.Yes Then Exit Sub

        With dt.Rows(0)
            If anno.getErr.tipo <> enTipoErrore.Nessuno Then MsgBox("Correggere prima gli errori (campi in rosso).", MsgBoxStyle.Exclamation, "Attenzione") : Exit Sub
            ' Only the current year or the one before is accepted.
            If .Item("anno") <> Now.Year AndAlso .Item("anno") <> Now.Year - 1 Then MsgBox("Anno non valido.", MsgBoxStyle.Exclamation, "Attenzione") : Exit Sub

            ' The cancellation runs only with the "from number" option selected; in every case the
            ' form closes afterwards.
            If optDa.Checked Then
                If daN.getErr.tipo <> enTipoErrore.Nessuno Then MsgBox("Correggere prima gli errori (campi in rosso).", MsgBoxStyle.Exclamation, "Attenzione") : Exit Sub
                annullaOperazioni(.Item("anno"), .Item("daN"))
            End If
        End With

        Me.Close()

    End Sub

    Private Sub bttAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()

    End Sub

    Private Sub annullaOperazioni(ByVal anno As Integer, ByVal daN As Integer)
        ' The whole calendar year becomes the date range for the three statements below.
        Dim dal As New Date(anno, 1, 1)
        Dim al As New Date(anno, 12, 31)

        Using cn As SqlConnection = db.fnOpenCn
            Dim trn As SqlTransaction = cn.BeginTransaction
            Dim cm As New SqlCommand("", cn, trn), p As SqlParameter

            ' Parents previously marked as fully unloaded are reset when any of their unload links
            ' points to a formulari being unregistered. This step must run before the delete,
            ' because its EXISTS test needs those link rows.
            cm.CommandText = "Update formulari set scaricatoCompletamente=0 where scaricatoCompletamente=1 and exists " & _
                        "(Select * from formulari_scarichi FS inner join formulari F on FS.id_Formulari__S=F.id where FS.id_Padre=formulari.id and F.nRegistrazione>=@daN and F.dataRegistrazione between @da and @a)"

            cm.Parameters.Add("@da", SqlDbType.DateTime).Value = dal
            cm.Parameters.Add("@a", SqlDbType.DateTime).Value = al
            cm.Parameters.Add("@daN", SqlDbType.Int).Value = daN

            cm.ExecuteNonQuery()

            ' Removes the unload links whose child formulari are being unregistered.
            cm.CommandText = "delete formulari_scarichi where id_formulari__S in (select id from formulari where nRegistrazione>=@daN and dataRegistrazione between @da and @a)"
            cm.ExecuteNonQuery()

            ' Clears the registration number and load string of every formulari from daN onward
            ' within the year.
            cm.CommandText = "Update formulari set nregistrazione=NULL,stringaCarico='' where nRegistrazione>=@daN and dataRegistrazione between @da and @a"
            cm.ExecuteNonQuery()

            ' The three statements are committed together.
            trn.Commit()
        End Using
    End Sub
End Class
