' Extends the generic SQL database layer with record sets that pair a master row with the rows of
' its child tables, plus checks for rows in other tables that still reference those records. Child
' tables are found by name (parent name, underscore, suffix), and linking columns by the
' id_<table> prefix, optionally followed by __ and a qualifier. Reads and checks run inside the
' caller's SqlTransaction. Rows are built on a schema cached per table by newRowEx, which puts a
' created flag, and for child rows a deleted flag, before the real columns.
Imports ns
Imports ns.nsDB
Imports ns.ndGen

Public MustInherit Class clsSqlDb_Tecnologia
    Inherits clsSqlDb
    Implements iDatiGest

    Public MustOverride Function fnNewId(ByVal nomeTabella As String) As Long Implements iDatiGest.fnNewId

    Public Sub New(ByVal istanza As String, ByVal database As String, ByVal user As String, ByVal pwd As String, ByVal minPoolSize As Integer, ByVal maxPoolSize As Integer)
        MyBase.New(istanza, database, user, pwd, minPoolSize, maxPoolSize)
    End Sub

    Public Sub New(ByVal istanza As String, ByVal database As String, ByVal user As String, ByVal pwd As String, ByVal minPoolSize As Integer, ByVal maxPoolSize As Integer, ByVal mars As Boolean)
        MyBase.New(istanza, database, user, pwd, minPoolSize, maxPoolSize, mars)
    End Sub

    ''' <summary>
    ''' Names the table class, so the default property below can convert what MyBase.tab returns
    ''' into clsSqlTab_Tecnologia; the conversion succeeds only when the stored table object is of
    ''' this type.
    ''' </summary>
    Protected Overrides Function getTabType() As Type
        Return GetType(clsSqlTab_Tecnologia)
    End Function

    Default Public Overloads ReadOnly Property tab(ByVal nomeTabella As String) As clsSqlTab_Tecnologia
        Get
            Return MyBase.tab(nomeTabella)
        End Get
    End Property

    ''' <summary>
    ''' Loads the master row whose id equals idRecord, then one clsDati per child table holding that
    ''' table's rows with id_Padre = idRecord, keyed by child table name. Every loaded row has its
    ''' flags set to 0, which marks it as read rather than created.
    ''' </summary>
    Public Function fnReadRecordEx(ByVal nomeTabella As String, ByVal idRecord As Long, ByVal t As System.Data.SqlClient.SqlTransaction) As clsDati
        Dim ris As New clsDati(nomeTabella, Nothing)

        ris.lstRecord = leggiDataRowEx(False, nomeTabella, "id=" & idRecord, t)

        For Each kvp As KeyValuePair(Of String, clsSqlTab_Tecnologia) In tab(nomeTabella).lstTabFigli
            Dim i As New clsDati(kvp.Key, ris)
            i.lstRecord = leggiDataRowEx(True, kvp.Key, "id_Padre = " & idRecord, t)
            ris.lstTabelleMolti.Add(kvp.Key, i)
        Next

        Return ris
    End Function

    ''' <summary>
    ''' Builds an unsaved record: one master row from the cached schema with id set to newId, so
    ''' created defaults to 1. Each child table gets an empty clsDati linked to the master.
    ''' </summary>
    Public Function fnNewRecordEx(ByVal nomeTabella As String, ByVal newId As Long) As clsDati
        Dim ris As New clsDati(nomeTabella, Nothing)

        ris.lstRecord = New List(Of DataRow)
        ris.lstRecord.Add(tab(nomeTabella).newRowEx(False))
        ris.lstRecord(0)("id") = newId

        For Each kvp As KeyValuePair(Of String, clsSqlTab_Tecnologia) In tab(nomeTabella).lstTabFigli
            Dim i As New clsDati(kvp.Key, ris)
            ris.lstTabelleMolti.Add(kvp.Key, i)
        Next

        Return ris
    End Function

    ''' <summary>
    ''' Child rows get both flags and are ordered by nRiga; master rows get only created. The flag
    ''' columns come first in the same order as in newRowEx, so copying ItemArray by position puts
    ''' each value in the matching column.
    ''' </summary>
    Private Function leggiDataRowEx(ByVal blnFiglio As Boolean, ByVal nomeTabella As String, ByVal where As String, ByVal t As System.Data.SqlClient.SqlTransaction) As List(Of DataRow)
        Dim ris As New List(Of DataRow)
        Dim cmd As String
        If blnFiglio Then
            cmd = "select convert(bit,0) deleted, convert(bit,0) created, * from " & nomeTabella & " where " & where & " order by nRiga"
        Else
            cmd = "select convert(bit,0) created, * from " & nomeTabella & " where " & where
        End If

        Dim dr As DataRow = tab(nomeTabella).newRowEx(blnFiglio)

        ' The rows are read inside the caller's transaction. A fresh detached row is made after
        ' each add so that every list entry is a distinct DataRow. Reusing dr would overwrite every
        ' entry with the last record.
        For Each rec As DataRow In fnExeDT(cmd, t).Rows
            ' Copying the read row over the detached row sets created to 0, replacing the default
            ' of 1.
            dr.ItemArray = rec.ItemArray
            ris.Add(dr)
            dr = tab(nomeTabella).newRowEx(blnFiglio)
        Next

        Return ris
    End Function

    Public Function fnNewRowEx(ByVal nomeTabella As String, ByVal blnFiglio As Boolean) As System.Data.DataRow Implements iDatiGest.fnNewRowEx
        Return tab(nomeTabella).newRowEx(blnFiglio)
    End Function

    ''' <summary>
    ''' Only typeCategory is filled in, taken from the table's field definition.
    ''' </summary>
    Public Function getColInfo(ByVal nomeTabella As String, ByVal colName As String) As iDatiGest.clsColInfo Implements iDatiGest.getColInfo
        Dim ris As New iDatiGest.clsColInfo

        ris.typeCategory = tab(nomeTabella).lstCampi(colName).getTypeCategory

        Return ris
    End Function

    ''' <summary>
    ''' Keys ignore case, so two column names that differ only in case would make Add throw.
    ''' </summary>
    Public Function getColumnsInfo(ByVal nomeTabella As String) As System.Collections.Generic.Dictionary(Of String, iDatiGest.clsColInfo) Implements iDatiGest.getColumnsInfo
        Dim ris As New Dictionary(Of String, iDatiGest.clsColInfo)(New clsCaseInsensitiveEqualityComparer)

        For Each colName As String In tab(nomeTabella).lstNomiCampi
            ris.Add(colName, getColInfo(nomeTabella, colName))
        Next

        Return ris
    End Function

    ''' <summary>
    ''' Ritorna la nome del campo FK leggendo il nome della tabella
    ''' </summary>
    ''' <param name="tableName">nome della table di riferimento</param>
    ''' <returns>nome del campo FK</returns>
    ''' <remarks></remarks>
    Public Function getFieldNameFK(ByVal tableName As String) As String
        ' A leading underscore is dropped, so "_Clienti" and "Clienti" both give "id_Clienti".
        ' lstFK reverses this by trying the bare name first and then the underscored one.
        If tableName.StartsWith("_") Then
            Return "id_" & tableName.Substring(1)
        Else
            Return "id_" & tableName
        End If
    End Function

    ''' <summary>
    ''' Torna una lista con chiave in nomi di tabella e valore lista di colonne 
    ''' </summary>
    ''' <param name="tableName">nome della table di riferimento</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function lstTableFieldLinked(ByVal tableName As String) As System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.List(Of String)) Implements iDatiGest.lstTableFieldLinked
        ' Maps each table that has at least one linking column to the list of those columns. A
        ' column links when its name equals the key field or starts with it plus "__", so for
        ' table Clienti both id_Clienti and id_Clienti__fatturazione match, ignoring case.
        Dim lstRis As New Dictionary(Of String, List(Of String))(New clsCaseInsensitiveEqualityComparer)
        Dim strFieldFK As String

        'vedere metodo di sopra
        strFieldFK = getFieldNameFK(tableName)


        ' Every table in the database is scanned, including the referenced table itself.
        For Each t As clsSqlTab In db.lstTab.Values
            For Each cmp As clsSqlTab.clsField In t.lstCampi.Values
                If cmp.name.Equals(strFieldFK, StringComparison.OrdinalIgnoreCase) OrElse _
                    cmp.name.StartsWith(strFieldFK & "__", StringComparison.OrdinalIgnoreCase) Then

                    If Not lstRis.ContainsKey(t.name) Then lstRis.Add(t.name, New List(Of String))
                    lstRis(t.name).Add(cmp.name)
                End If
            Next
        Next

        Return lstRis
    End Function

    ''' <summary>
    ''' Collects the ids whose references are excused, then walks the record tree. Without
    ''' soloDeleted, every master and child id is excused; with it, only child rows flagged deleted
    ''' are. The result maps each checked table name to the tables holding references.
    ''' </summary>
    Public Overloads Function fnCheckFK(ByVal dati As nsDB.clsDati, ByVal t As System.Data.SqlClient.SqlTransaction, ByVal soloDeleted As Boolean) As System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.List(Of System.Data.DataTable)) Implements iDatiGest.fnCheckFK
        Dim lstRis As New Dictionary(Of String, List(Of DataTable))(New clsCaseInsensitiveEqualityComparer)

        Dim lstIdDeleted As New Generic.List(Of Long)
        'accodo tutti gli id
        For Each r As DataRow In dati.lstRecord
            If Not soloDeleted Then lstIdDeleted.Add(r("id"))

        Next
        For Each d As clsDati In dati.lstTabelleMolti.Values
            For Each r As DataRow In d.lstRecord
                ' Adds the id when soloDeleted is off, or when the row is flagged deleted.
                If Not (soloDeleted AndAlso Not CType(r("deleted"), Boolean)) Then lstIdDeleted.Add(r("id"))
            Next
        Next
        fnVerificaFKRic(dati, lstIdDeleted, t, lstRis, soloDeleted)

        Return lstRis
    End Function

    Private Sub fnVerificaFKRic(ByVal dati As clsDati, ByVal lstIdDeleted As List(Of Long), ByVal t As System.Data.SqlClient.SqlTransaction, ByRef lstDTRis As Dictionary(Of String, List(Of DataTable)), ByVal soloDeleted As Boolean)

        ' An empty record list returns at once, so the child tables under it are not visited
        ' either.
        If dati.lstRecord.Count = 0 Then Return

        Dim ffk As Dictionary(Of String, List(Of String)) = lstTableFieldLinked(dati.nomeTabella)

        Dim strListaId As String
        ' With soloDeleted, the top-level record (no tabPadre) is not checked, while child records
        ' contribute only the ids of rows flagged deleted. An empty id list means nothing to query
        ' for this level.
        If soloDeleted Then
            ''se tabella di relazione (__)  vuol dire che è molto molti..e se  cancello recordPadre, cancello tutti
            'gestito dal gestionale solo record padre..quelli figli sono su eliminazione del padre
            If IsNothing(dati.tabPadre) Then
                strListaId = ""
            Else
                strListaId = dati.lstRecord.ndToString("id", AddressOf filtroSoloDeleted, False)
            End If
        Else
            strListaId = dati.lstRecord.ndToString("id", Nothing, False)
        End If
        If strListaId <> "" Then
            Dim l As List(Of DataTable) = fnVerificaFK(lstIdDeleted, ffk, strListaId, t)
            ' Add throws if the same table name is reached twice in the tree.
            If l.Count > 0 Then lstDTRis.Add(dati.nomeTabella, l)
        End If

        ' Recurses into every child clsDati with the same excused ids and the same result
        ' dictionary.
        If Not IsNothing(dati.lstTabelleMolti) Then
            For Each d As clsDati In dati.lstTabelleMolti.Values
                fnVerificaFKRic(d, lstIdDeleted, t, lstDTRis, soloDeleted)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Torna le tabelle con i record che hanno un riferimento agli id indicati
    ''' </summary>
    ''' <param name="lstIdDeleted"></param>
    ''' <param name="lstTabelleCampi"></param>
    ''' <param name="strListaId"></param>
    ''' <returns>Una tabella per ogni tabella collegata che ha almeno un record con un riferimento</returns>
    ''' <remarks></remarks>
    Private Function fnVerificaFK(ByVal lstIdDeleted As List(Of Long), ByVal lstTabelleCampi As Dictionary(Of String, List(Of String)), ByVal strListaId As String, ByVal t As System.Data.SqlClient.SqlTransaction) As List(Of DataTable)
        ' Runs all queries through one command bound to the transaction's connection, so the
        ' queries see changes the transaction has not yet committed.
        Dim lstRis As New List(Of DataTable)

        ''apro comando sql
        Dim cmd As New SqlClient.SqlCommand("", t.Connection, t)
        Dim da As New SqlClient.SqlDataAdapter(cmd)


        For Each kvp As KeyValuePair(Of String, List(Of String)) In lstTabelleCampi
            Dim lstCmp As List(Of String) = kvp.Value

            'recupera anche l'id che va in delete
            Dim lstCmpSQL As String = "select id,cast(0 as bigint) as idDeleted"

            lstCmpSQL &= _IEnumerable.ndToString(lstCmp, ",", "", ",")
            ' Builds an OR across every linking column, each tested with IN against the same id
            ' list.
            Dim w As String = lstCmp(0) & " in " & strListaId
            For i As Integer = 1 To lstCmp.Count - 1
                w &= " or " & lstCmp(i) & " in " & strListaId
            Next

            ' The DataTable is named after the linked table, so callers can tell which table each
            ' result came from.
            Dim dt As New DataTable(kvp.Key)

            cmd.CommandText = lstCmpSQL & " from " & kvp.Key & " where " & w
            da.Fill(dt)

            'scorro per togliere quelli deleted!
            For i As Integer = dt.Rows.Count - 1 To 0 Step -1
                If lstIdDeleted.Contains(dt.Rows(i)("id")) Then dt.Rows.RemoveAt(i)
            Next

            If dt.Rows.Count > 0 Then

                ' For each remaining row, idDeleted records the first linking column value found
                ' among the excused ids, or stays 0. Example: excused ids 7 and 9, and row id 40
                ' with id_Clienti = 9, so idDeleted becomes 9.
                For Each r As DataRow In dt.Rows

                    For Each cmp As String In lstCmp
                        If lstIdDeleted.Contains(nvl(r(cmp), -1)) Then
                            'appena trovato un id NON aggiunto lo aggiungo e esco
                            r("idDeleted") = r(cmp)
                            Exit For
                        End If
                    Next
                Next

                lstRis.Add(dt)
            End If
        Next

        Return lstRis
    End Function

    ''' <summary>
    ''' Used as the row filter for the id list, so only rows whose deleted flag is true contribute
    ''' ids.
    ''' </summary>
    Private Function filtroSoloDeleted(ByVal dr As DataRow) As Boolean
        Return dr("deleted")
    End Function
End Class

Public Class clsSqlTab_Tecnologia
    Inherits clsSqlTab

    Private myDb As clsSqlDb_Tecnologia
    ''' <summary>
    ''' Built on the first call to lstTabFigli and never rebuilt, so later changes to the table list
    ''' or to ndGetLstTabFigli are not picked up.
    ''' </summary>
    Private myLstTabFigli As Dictionary(Of String, clsSqlTab_Tecnologia) = Nothing
    Private myLstFK As Dictionary(Of String, clsSqlTab_Tecnologia) = Nothing
    ''' <summary>
    ''' Schema-only table made by newRowEx; each row it hands out comes from this one table.
    ''' </summary>
    Private myDtEx As DataTable = Nothing
    Public ndLstColDaNonSalvare As New List(Of String)

    Public Delegate Function delGetLstTabFigli(ByVal tableName As String) As List(Of String)
    ''' <summary>
    ''' Optional hook that names extra child tables. It is read only while lstTabFigli builds its
    ''' cache, so it must be set before the first call.
    ''' </summary>
    Public ndGetLstTabFigli As delGetLstTabFigli

    Public Sub New(ByVal name As String, ByVal db As clsSqlDb_Tecnologia)
        MyBase.New(name, db)
        myDb = db
    End Sub

    Public Function lstTabFigli() As Dictionary(Of String, clsSqlTab_Tecnologia)
        If IsNothing(myLstTabFigli) Then
            myLstTabFigli = New Dictionary(Of String, clsSqlTab_Tecnologia)(New clsCaseInsensitiveEqualityComparer)
            Dim nomePre As String = name & "_"
            For Each t As clsSqlTab In myDb.lstTab.Values
                If t.name.StartsWith(nomePre, StringComparison.OrdinalIgnoreCase) Then
                    ' Accepts only a suffix with no further underscore. For Ordine, Ordine_Righe
                    ' has its last underscore at position 6, which equals the name length, so it
                    ' is taken; Ordine_Righe_Note has its last underscore at 12 and is skipped.
                    If t.name.LastIndexOf("_") = name.Length Then myLstTabFigli.Add(t.name, t)
                End If
            Next

            If Not IsNothing(ndGetLstTabFigli) Then
                Dim lst As List(Of String) = ndGetLstTabFigli(name)
                If Not IsNothing(lst) Then
                    For Each tableName As String In lst
                        ' A name the hook returns that was already found by the naming rule makes
                        ' Add throw.
                        myLstTabFigli.Add(tableName, db.tab(tableName))
                    Next
                End If
            End If
        End If
        Return myLstTabFigli
    End Function

    Public Function newRowEx(ByVal blnFiglio As Boolean) As System.Data.DataRow
        ' The schema is built once, from the flag passed on the first call; later calls reuse it
        ' whatever blnFiglio they pass.
        If IsNothing(myDtEx) Then
            Dim sql As String = ""
            If blnFiglio Then
                ' The condition 1=0 returns no rows, only columns. The constant flag values in the
                ' select are therefore never applied, which is why the defaults are set on the
                ' columns below.
                sql = "select convert(bit,0) deleted, convert(bit,1) created, * from " & name & " where 1=0"
                myDtEx = myDb.fnExeDT(sql)
                myDtEx.Columns("deleted").DefaultValue = 0
                myDtEx.Columns("created").DefaultValue = 1
            Else
                sql = "select convert(bit,1) created, * from " & name & " where 1=0"
                myDtEx = myDb.fnExeDT(sql)
                myDtEx.Columns("created").DefaultValue = 1
            End If

        End If
        Return myDtEx.NewRow
    End Function
    Public Function getColIndexInRowEx(ByVal colName As String, ByVal blnFiglio As Boolean) As Integer
        ' Loads the schema if needed. Ordinals include the one or two flag columns placed before
        ' the real columns.
        If IsNothing(myDtEx) Then newRowEx(blnFiglio)
        Return myDtEx.Columns(colName).Ordinal
    End Function

    ''' <summary>
    ''' Maps each column starting with id_ to the table it points to, built once and cached.
    ''' </summary>
    Public Function lstFK() As Dictionary(Of String, clsSqlTab_Tecnologia)
        If IsNothing(myLstFK) Then
            myLstFK = New Dictionary(Of String, clsSqlTab_Tecnologia)(New clsCaseInsensitiveEqualityComparer)

            For Each colName As String In lstCampi.Keys
                If colName.StartsWith("id_", StringComparison.OrdinalIgnoreCase) Then
                    ' The table name is the text between "id_" and the first "__", or the end of
                    ' the name. For id_Clienti__fatt, i is 10 and l is 7, which gives "Clienti".
                    Dim i As Integer = colName.IndexOf("__")
                    If i < 0 Then i = colName.Length
                    Dim l As Integer = i - 3
                    Dim tName As String = colName.Substring(3, l)
                    If tName.Equals("Padre", StringComparison.OrdinalIgnoreCase) Then
                        ' id_Padre points to the table named by the part of this name before the
                        ' last underscore. A name without an underscore makes Substring throw.
                        myLstFK.Add(colName, myDb(name.Substring(0, name.LastIndexOf("_"))))
                    Else
                        ' Tries the bare table name first and falls back to the underscored form,
                        ' mirroring getFieldNameFK.
                        If myDb.lstTab.ContainsKey(tName) Then
                            myLstFK.Add(colName, myDb.tab(tName))
                        Else
                            myLstFK.Add(colName, myDb("_" & tName))
                        End If

                    End If
                End If
            Next
        End If
        Return myLstFK
    End Function

End Class
