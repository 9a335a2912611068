' Checks client-supplied rows against the column specs held in clsSqlDb before saving, and
' collects the problems in one clsSalvaRis. fnVerifica runs fnVerificaRic on the top-level clsDati
' and then once on each child table in lstTabelleMolti, with all calls sharing the same result
' object. From the collected entries it sets the overall outcome. Besides reporting errors, the
' checks also rewrite nulls in non-nullable numeric and text columns to 0 or an empty string, so
' the caller's rows are changed in place.
Imports ns
Imports ns.nsDB
Imports ns.nsDB.clsSqlDb
Imports ns.nsDB.clsSqlTab
Imports System.Data.SqlClient
Imports System.Data

Public Module clsDati_Client

    ''' <param name="dati">clsDati</param>
    ''' <param name="db">clsSqlDb</param>
    Public Function fnVerifica(ByVal dati As clsDati, ByVal db As clsSqlDb) As clsFunzioniCustom.clsSalvaRis

        'salvataggio come record
        '________________________________________________________________________
        Dim ris As New clsFunzioniCustom.clsSalvaRis
        ' Only one level of children is visited: fnVerificaRic itself never descends into
        ' lstTabelleMolti.
        fnVerificaRic(dati, db, ris)
        'verifica delle tabelle figlie
        '_____________________________________________________________________________________________
        For Each t As clsDati In dati.lstTabelleMolti.Values
            fnVerificaRic(t, db, ris)
        Next
        ' With no entries the outcome is left as clsSalvaRis sets it; otherwise any entry whose
        ' flgAvvertimento is False turns the outcome into errors instead of warnings.
        If ris.lstCampiErrori.Count > 0 Then
            ris.esitoSalvataggio = clsRemObjectB.enEsitoSalvataggio.avvisiNeiCampi
            For Each c As clsCampoErrore In ris.lstCampiErrori
                If c.flgAvvertimento = False Then
                    ris.esitoSalvataggio = clsRemObjectB.enEsitoSalvataggio.erroriNeiCampi
                    Exit For
                End If
            Next
        End If
        Return ris

    End Function
    Private Sub fnVerificaRic(ByVal dati As clsDati, ByVal db As clsSqlDb, ByVal ris As clsFunzioniCustom.clsSalvaRis)

        ' Columns filled in by the system, which are skipped because the table spec is not checked
        ' against them.
        Dim campiAutomatici() As String = {"id", "id_Padre", "deleted", "created", "nRiga"}
        If dati.lstRecord.Count = 0 Then Exit Sub
        ' Whether the table has a deleted column is read from the first record, and the same
        ' answer is used for every row.
        Dim badFilterDeleted As Boolean = dati.record(0).Table.Columns.Contains("deleted")
        With dati
            For Each dr As DataRow In .lstRecord
                ' Rows flagged as deleted are not validated, since they will not be written as
                ' data.
                If badFilterDeleted AndAlso nvl(dr("deleted"), False) Then Continue For
                'verifica di congruenza con la spec
                For Each c As DataColumn In dr.Table.Columns
                    Dim campo As String = c.ColumnName
                    If ndContains(campiAutomatici, campo, True) Then Continue For
                    ' Each remaining column must be found in the spec of the table named by
                    ' nomeTabella.
                    Dim specCampo As clsSqlTab.clsField = db.tab(dati.nomeTabella).lstCampi(campo)
                    Select Case specCampo.dataType
                        Case SqlDbType.BigInt, SqlDbType.Bit, SqlDbType.Decimal, SqlDbType.Int, SqlDbType.Float, _
                            SqlDbType.Money, SqlDbType.Real, SqlDbType.SmallInt, SqlDbType.TinyInt, SqlDbType.SmallMoney
                            If IsDBNull(dr(campo)) Then
                                ' A null in a non-nullable number is replaced with 0 and not
                                ' reported.
                                If specCampo.nullable = False Then dr(campo) = 0
                            Else
                                If specCampo.dataType = SqlDbType.Decimal Then
                                    ' The number of integer digits allowed is precision minus
                                    ' scale. For decimal(5,2) that gives 3, so 999.99 passes and
                                    ' 1000 is reported because it is at least 10^3.
                                    Dim nDigit As Integer = specCampo.numPrecision - specCampo.numScale
                                    If Math.Abs(System.Convert.ToDouble(dr(campo))) >= Math.Pow(10, nDigit) Then
                                        ris.lstCampiErrori.Add(dr("id"), campo, "Valore troppo grande", False)
                                    End If
                                End If
                            End If
                        Case SqlDbType.Char, SqlDbType.NChar, SqlDbType.NVarChar, SqlDbType.VarChar
                            If IsDBNull(dr(campo)) Then
                                If specCampo.nullable = False Then dr(campo) = ""
                            Else
                                If CStr(dr(campo)).Length > specCampo.maxLength Then
                                    ' A maxLength of -1 means no limit, so a text longer than -1
                                    ' characters is never reported.
                                    If specCampo.maxLength <> -1 Then
                                        ris.lstCampiErrori.Add(dr("id"), campo, "Testo troppo lungo", False)
                                    End If
                                End If
                            End If
                        ' Text and NText have no length check here; only a null in a non-nullable
                        ' column is replaced with an empty string.
                        Case SqlDbType.NText, SqlDbType.Text
                            If IsDBNull(dr(campo)) AndAlso Not specCampo.nullable Then
                                dr(campo) = ""
                            End If
                        Case SqlDbType.DateTime
                            If IsDBNull(dr(campo)) Then
                                If Not specCampo.nullable Then
                                    ris.lstCampiErrori.Add(dr("id"), campo, "Campo obbligatorio", False)
                                End If
                            Else
                                Dim val As Date = dr(campo)
                                ' The accepted range is 1/1/1753 to 12/31/9999, the range of SQL
                                ' Server datetime.
                                If (val < #1/1/1753#) Then
                                    ris.lstCampiErrori.Add(dr("id"), campo, "Valore troppo piccolo", False)
                                ElseIf val > #12/31/9999 11:59:59 PM# Then
                                    ris.lstCampiErrori.Add(dr("id"), campo, "Valore troppo grande", False)
                                End If
                            End If
                        Case SqlDbType.SmallDateTime
                            If IsDBNull(dr(campo)) Then
                                If Not specCampo.nullable Then
                                    ris.lstCampiErrori.Add(dr("id"), campo, "Campo obbligatorio", False)
                                End If
                            Else
                                Dim val As Date = dr(campo)
                                ' The accepted range is 1/1/1900 to 6/6/2079 23:59:59, the range
                                ' of SQL Server smalldatetime.
                                If (val < #1/1/1900#) Then
                                    ris.lstCampiErrori.Add(dr("id"), campo, "Valore troppo piccolo", False)
                                ElseIf val > #6/6/2079 11:59:59 PM# Then
                                    ris.lstCampiErrori.Add(dr("id"), campo, "Valore troppo grande", False)
                                End If
                            End If
                        Case SqlDbType.Time
                            If IsDBNull(dr(campo)) Then
                                If Not specCampo.nullable Then
                                    ris.lstCampiErrori.Add(dr("id"), campo, "Campo obbligatorio", False)
                                End If
                            Else
                                Dim val As TimeSpan = dr(campo)
                                ' Time must be under one day. For example, 25 hours has Days = 1
                                ' and is reported.
                                If val.Days > 0 Then
                                    ris.lstCampiErrori.Add(dr("id"), campo, "Valore troppo grande", False)
                                End If
                            End If
                        ' Types not listed, such as uniqueidentifier, get no check at all.
                        Case SqlDbType.Binary, SqlDbType.Image, SqlDbType.VarBinary
                            If IsDBNull(dr(campo)) AndAlso Not specCampo.nullable Then
                                ris.lstCampiErrori.Add(dr("id"), campo, "Campo obbligatorio", False)
                            End If
                    End Select
                Next
            Next
        End With
    End Sub

End Module
