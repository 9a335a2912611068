' Loads the rows that are currently stored in the database for the records of a clsDati, together
' with its child tables, inside a given transaction. The public fnDatiOld starts at the root with
' no parent. The private overload reads one table and then calls itself once for each child table.
' The result mirrors the input record by record, so the stored state can be compared position by
' position.
Imports ns
Imports ns.nsDB
Imports ndRemObject
Imports ns.nsDB.clsDBFunzioni
Imports System.Data.SqlClient
Imports Microsoft.Practices.Unity

Public Module clsDati_Server

    Public Function fnDatiOld(ByVal dati As clsDati, ByVal t As SqlTransaction, ByVal db As clsSqlDb_Server) As clsDati
        Return fnDatiOld(dati, Nothing, t, db)
    End Function
    Private Function fnDatiOld(ByVal dati As clsDati, ByVal tabPadre As clsDati, ByVal t As SqlTransaction, ByVal db As clsSqlDb_Server) As clsDati
        ' A table with a parent is a child table; only the root loads children, so recursion stops
        ' after one level.
        Dim isTabGerarchica As Boolean = (IsNothing(tabPadre) = False)
        Dim cm As New SqlCommand("", t.Connection, t)
        Dim datiRis As New clsDati(dati.nomeTabella, tabPadre)
        Dim dr As DataRow
        'lettura tabella
        '_____________________________________________________________________________________________________________________________________________
        If dati.lstRecord.Count > 0 Then
            If db(dati.nomeTabella) Is Nothing Then
                Throw New ArgumentException("Tabella non definita nel database: " & dati.nomeTabella)
            End If
            Dim posId As Integer = dati.lstRecord(0).Table.Columns.IndexOf("id")
            Dim lstId As String = dati.lstRecord.ndToString(posId, Nothing, False)
            'select e recupero delle nuove righe
            If isTabGerarchica Then
                ' Constant created (and for children deleted) columns are prepended so that the
                ' values read match the column order of the row built by newRowEx.
                cm.CommandText = "select convert(bit,0) deleted, convert(bit,0) created, * from " & dati.nomeTabella & " where id in " & lstId
            Else
                cm.CommandText = "select convert(bit,0) created, * from " & dati.nomeTabella & " where id in " & lstId
            End If
            Dim dtr As SqlDataReader = cm.ExecuteReader()
            Dim hashDR As New Dictionary(Of Long, DataRow)
            Dim values(dtr.FieldCount - 1) As Object
            While dtr.Read
                ' The id column is assumed to sit at the same position here as in the input table,
                ' because posId is taken from the input rows.
                dr = db(dati.nomeTabella).newRowEx(False)
                dtr.GetValues(values)
                dr.ItemArray = values
                hashDR.Add(dr(posId), dr)
            End While
            ' The reader is closed before child tables are queried on the same connection, which
            ' by default allows only one open reader.
            dtr.Close()
            For nRiga As Integer = 0 To dati.lstRecord.Count - 1
                Dim id As Long = dati.id(nRiga)
                ' Ids with no row in the database, for example new records, get Nothing at the
                ' same position, keeping the result aligned with the input. A repeated input id
                ' gets the same DataRow again.
                If hashDR.ContainsKey(id) Then
                    datiRis.lstRecord.Add(hashDR(id))
                Else
                    datiRis.lstRecord.Add(Nothing)
                End If
            Next
        End If

        'lettura delle tabelle figlie
        If isTabGerarchica = False Then
            For Each dat As clsDati In dati.lstTabelleMolti.Values
                Dim datiFiglio As clsDati = fnDatiOld(dat, datiRis, t, db)
                datiRis.lstTabelleMolti.Add(datiFiglio.nomeTabella, datiFiglio)
            Next
        End If
        Return datiRis

    End Function

End Module
