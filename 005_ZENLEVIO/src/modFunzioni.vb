' Provides shared helpers for protocol numbers, which are stored as year*100000 + sequence.
' getProtocollo computes the next free number, ndFormatProtocollo renders it as "yy.nnnn", and
' checkProtocollo validates a record before saving. ndGetScadenza maps a customer code to an
' expiry date and returns an error or a warning message.
Imports ns
Imports ns.nsDB
Imports System.Data.SqlClient
Imports nsServer

Public Module modFunzioni
    Public Function getProtocollo(tabella As String, myId As Long, anno As Integer, flgIgnoraAnno As Boolean, t As sqlTransaction, Optional valMin As Integer = 0, Optional valMax As Integer = 99999) As Integer
        'Max Protocollo usa Valmin=0 e valMax=99999
        'Altrimenti valMin e valMax devono settare i nuovi limiti
        Dim ris As Integer = 0
        If flgIgnoraAnno Then
            ' When the year is ignored, the highest low five digits across all years is taken and
            ' then given the requested year as prefix. Numbering therefore continues from the
            ' previous year instead of restarting.
            ris = _object.nvl(db.fnExeScalar("select max(protocollo % 100000) from " & tabella & " where (protocollo % 100000 between " & valMin & " and " & valMax & ") and id<>" & myId, t), 0)
            If ris <> 0 Then ris += anno * 100000
        Else
            ' Otherwise only protocols whose year part equals anno are considered.
            ris = _object.nvl(db.fnExeScalar("select max(protocollo) from " & tabella & " where (protocollo % 100000 between " & valMin & " and " & valMax & ") and protocollo/100000=" & anno & " and id<>" & myId, t), 0)
        End If
        ' Zero means nothing in the range matched. Numbering then starts at valMin+1.
        If ris = 0 Then
            Return anno * 100000 + valMin + 1
        Else
            ' Example: the maximum is 202400037, so the result is 202400038.
            Return ris + 1
        End If

    End Function

    Public Function ndFormatProtocollo(n As Object) As String
        If _object.nvl(n, 0) = 0 Then
            Return ""
        End If
        ' Example: 202400037 gives year 24 and number 37, which format as "24.0037".
        Dim myAnno As Integer = CInt((n \ 100000) - 2000)
        Dim myNumero As Integer = CInt(n Mod 100000)


        Return myAnno.ToString("00") & "." & myNumero.ToString("0000")
    End Function
    Public Class clsGetScadenzaRis
        Public avviso As String = ""
        Public errore As String = ""
    End Class
    Public Function ndGetScadenza(codiceCliente As String) As clsGetScadenzaRis
        Dim ris As New clsGetScadenzaRis
        Dim scadenza As Date = New Date(2100, 12, 31)
        ' An empty or unknown code sets errore but keeps the far-future default date, so the
        ' expiry checks below do not change that message.
        Select Case codiceCliente
            Case "talnetra593258"
                scadenza = New Date(2016, 10, 30)
            Case "demoND184362012"
                scadenza = New Date(2050, 10, 30)
            Case ""
                'non definito
                ris.errore = "E' necessario impostare il codice cliente nel file config del server"

            Case Else
                ris.errore = "Codice cliente " & codiceCliente & " non trovato"

        End Select

        ' An expired date replaces errore. A date within one month sets only avviso.
        If Now.Date > scadenza Then
            ris.errore = "Il software è scaduto in data " & scadenza.ToString("dd/MM/yyyy")
            Return ris
        End If

        If (Now.Date.AddMonths(1) > scadenza) Then
            ris.avviso = "Il software scadrà il " & scadenza.ToString("dd/MM/yyyy")
            Return ris
        End If

        Return ris
    End Function

    Public Function checkProtocollo(dati As nsDB.clsDati, ris As clsFunzioniCustom.clsSalvaRis, nomeCampoData As String) As Boolean
        Dim num As Integer
        Using cn = db.fnOpenCn()
            ' Unlike clsDdt.salva, this uniqueness check spans all years and ignores the date.
            Using cmd As New SqlCommand("Select count (*) from " & dati.nomeTabella & " where protocollo=@protocollo and id<>@id", cn)
                cmd.Parameters.AddWithValue("@protocollo", dati.record("protocollo"))
                cmd.Parameters.AddWithValue("@id", dati.id)
                num = CInt(cmd.ExecuteScalar())
            End Using
        End Using
        If num > 0 Then
            ris.lstCampiErrori.Add(dati.id, "protocollo", "Protocollo già utilizzato", False)
            Return False
        End If

        ' For example, protocollo 202400037 requires a date in year 2024. This mismatch is
        ' recorded as an error, but the function still returns True. Only a duplicate number
        ' returns False.
        If dati.record(nomeCampoData).Year() <> dati.record("protocollo") \ 100000 Then
            ris.lstCampiErrori.Add(dati.id, nomeCampoData, "L'anno della data deve corrispondere all'anno del protocollo", False)
        End If
        Return True
    End Function

End Module
