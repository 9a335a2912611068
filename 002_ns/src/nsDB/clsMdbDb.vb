Imports ns.nsDB.dati

Imports System.Data.OleDb
Imports System.Text

Namespace nsDB
Public Class clsMdbDb

    Protected _StrConnection As String
    Protected Friend _cn As OleDbConnection
    Dim _t As OleDbTransaction

    Protected _LstTab As Dictionary(Of String, clsMdbTab)

#Region "Costruttori"

    Public Sub New(nomeFile As String, blnLoadInfoTabelle As Boolean)

        _StrConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & nomeFile & ";Persist Security Info=True"

        _cn = New OleDbConnection(_StrConnection)
        ' The connection is opened here and stays open for the object's lifetime; every command in
        ' this class runs on it.
        _cn.Open()

        ' When this is False, _LstTab stays Nothing. In that case tab, lstTab,
        ' lstTableFieldLinked, getCmdInsert and getCmdUpdate fail.
        If (blnLoadInfoTabelle) Then

            fnLoadInfoTabelle()

        End If

    End Sub

#End Region

#Region "Gestione Transazione"

    ''' <summary>
    ''' Inizia una transazione
    ''' </summary>
    Public Sub fnBeginTransaction()
        ' _t holds a single transaction. Commands built afterwards pick it up until commit or
        ' rollback clears it.
        _t = _cn.BeginTransaction()
    End Sub

    ''' <summary>
    ''' Fa il commit della transazione e la resetta
    ''' </summary>
    Public Sub fnCommitTransaction()
        ' This requires a prior fnBeginTransaction, because _t is Nothing otherwise. Clearing it
        ' afterwards keeps later commands off the finished transaction.
        _t.Commit()
        _t = Nothing
    End Sub

    ''' <summary>
    ''' Fa il rollback della transazione e la resetta
    ''' </summary>
    Public Sub fnRollbackTransaction()
        ' This requires a prior fnBeginTransaction, because _t is Nothing otherwise. Clearing it
        ' afterwards keeps later commands off the finished transaction.
        _t.Rollback()
        _t = Nothing
    End Sub

#End Region


#Region "Lettura Dati"

    ''' <summary>
    ''' Esegue la Query desiderata e al posto di tornare un Datatable ritorna un'array di Object
    ''' </summary>
    ''' <param name="ris">
    ''' Lista di Object[] in cui vengono aggiunte le righe lette.
    ''' Ogni object[] contiene la riga di dati
    ''' </param>
    ''' <param name="sql">Query da eseguire</param>
    Public Sub fnExeReader(ris As List(Of Object()), sql As String)

        fnExeReader(ris, sql, Nothing)

    End Sub

    Public Sub fnExeReader(ris As List(Of Object()), sql As String, par() As OleDbParameter)

        ' A command on a connection with a pending transaction must carry that transaction, so _t
        ' is attached here. When no transaction is open, _t is Nothing.
        Dim cmd As New OleDbCommand(sql, _cn, _t)
        Dim mydr As OleDbDataReader
        Dim rec() As Object

        If Not IsNothing(par) Then
            cmd.Parameters.AddRange(par)
        End If

        mydr = cmd.ExecuteReader()

        Try
            While mydr.Read
                ' A fresh array is allocated for every row. If one buffer were reused, every entry
                ' in ris would be the same array holding the last row.
                ReDim rec(mydr.FieldCount - 1)
                mydr.GetValues(rec)
                ris.Add(rec)
            End While
        Finally
            ' The reader is disposed even when Read or GetValues throws. Null fields arrive as
            ' DBNull.Value.
            If Not IsNothing(mydr) Then
                mydr.Dispose()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Eseguo un datareader passando oggetto command
    ''' </summary>
    ''' <param name="cmd">Cmd da eseguire</param>
    Public Function fnExeReader(cmd As OleDbCommand) As OleDbDataReader

        ' Only a command without a connection is bound to _cn and _t. A command that already has a
        ' connection keeps whatever transaction it was given.
        If IsNothing(cmd.Connection) Then
            cmd.Connection = _cn
            cmd.Transaction = _t
        End If

        Return cmd.ExecuteReader()

    End Function


    ''' <summary>
    ''' Eseguo comando che non deve ritornare nulla
    ''' </summary>
    ''' <param name="cmd">comando da eseguire</param>
    Public Function fnExeNonQuery(cmd As OleDbCommand) As Integer

        If (IsNothing(cmd.Connection)) Then
            cmd.Connection = _cn
            cmd.Transaction = _t
        End If
        Return cmd.ExecuteNonQuery()

    End Function

    ''' <summary>
    ''' Esegue una query e ritorna il valore del primo campo della prima riga
    ''' risultato
    ''' </summary>
    ''' <param name="qry">Stringa sql della query</param>
    ''' <returns>Primo campo della prima riga</returns>
    Public Function fnExeScalar(qry As String) As Object
        Dim cmd As New OleDbCommand(qry, _cn, _t)

        ' Returns Nothing when the query yields no rows.
        Return cmd.ExecuteScalar()

    End Function

    ''' <summary>
    ''' Esegue una query e ritorna il valore del primo campo della prima riga
    ''' risultato
    ''' </summary>
    ''' <param name="cmd">Oggetto del tipo command completo</param>
    Public Function fnExeScalar(cmd As OleDbCommand) As Object

        If (IsNothing(cmd.Connection)) Then
            cmd.Connection = _cn
            cmd.Transaction = _t
        End If

        Return cmd.ExecuteScalar()

    End Function

    ''' <summary>
    ''' Esegue la Query desiderata e al posto di tornare un reader
    ''' torna un datatable
    ''' </summary>
    ''' <param name="cmd">Oggetto command da eseguire</param>
    Public Function fnExeDT(cmd As OleDbCommand) As DataTable

        If (IsNothing(cmd.Connection)) Then
            cmd.Connection = _cn
            cmd.Transaction = _t
        End If

        Return _DbCommand.ndExeDT(cmd)

    End Function

    ''' <summary>
    ''' Esegue la Query desiderata e al posto di tornare un reader
    ''' torna un datatable
    ''' </summary>
    Public Function fnExeDT(qry As String) As DataTable

        ' The new command has no connection, so fnExeDT binds it to _cn and the current
        ' transaction.
        Return fnExeDT(New OleDbCommand(qry))

    End Function

#End Region

#Region "Informazioni Database"


    ''' <summary>
    ''' Torna la tabella richiesta
    ''' </summary>
    ''' <param name="nomeTabella">nome della tabella</param>
    ''' <value>tabella desiderata</value>
    Default Public ReadOnly Property tab(nomeTabella As String) As clsMdbTab
        Get
            ' An unknown table name throws KeyNotFoundException.
            Return _LstTab(nomeTabella)
        End Get
    End Property

    ''' <summary>
    ''' Ritorna l'elenco delle tabelle presenti nel database
    ''' </summary>
    Public Overridable ReadOnly Property lstTab() As Dictionary(Of String, clsMdbTab)
        Get
            Return _LstTab
        End Get
    End Property

#End Region

#Region "Funzioni di utilità"


    ''' <summary>
    ''' Data una stringa corrispondente al nome di una tipologia di dato
    ''' ritorna il valore del campo Database tra quelli dichiarati in enumerator 
    ''' </summary>
    ''' <param name="tipo">Stringa corrispondente al nome del tipo dato</param>
    ''' <returns>campo tra quelli in enumerator OleDbType</returns>
    Public Shared Function fnMdbDbType(tipo As String) As OleDbType

        ' This always throws; only the Type overload maps types.
        Throw New Exception("Non ancora modificato per access")

    End Function

    ''' <summary>
    ''' Dato un tipo .NET ritorna il valore del campo Database
    ''' tra quelli dichiarati in enumerator 
    ''' </summary>
    ''' <param name="tipo">Tipo del dato</param>
    ''' <returns>campo tra quelli in enumerator OleDbType</returns>
    Public Shared Function fnMdbDbType(tipo As Type) As OleDbType

        If (tipo Is GetType(Boolean)) Then
            Return (OleDbType.Boolean)

        ElseIf (tipo Is GetType(Byte)) Then
            Return (OleDbType.TinyInt)

        ElseIf (tipo Is GetType(Int16)) Then
            Return (OleDbType.SmallInt)

        ElseIf (tipo Is GetType(Int32)) Then
            Return (OleDbType.Integer)

        ElseIf (tipo Is GetType(Int64)) Then
            Return (OleDbType.BigInt)

        ElseIf (tipo Is GetType(Single)) Then
            Return (OleDbType.Single)

        ElseIf (tipo Is GetType(Double)) Then
            Return (OleDbType.Double)

        ElseIf (tipo Is GetType(Decimal)) Then
            ' Decimal values are sent as Double, so digits beyond Double precision are lost.
            Return (OleDbType.Double)

        ElseIf (tipo Is GetType(DateTime)) Then
            Return (OleDbType.Date)

        ElseIf (tipo Is GetType(String)) Then
            Return (OleDbType.VarChar)

        ElseIf (tipo Is GetType(Byte())) Then
            Return (OleDbType.Binary)

        ElseIf (tipo Is GetType(System.TimeSpan)) Then
            Throw New Exception("Parametro tipo in fnMdbDbType non valido")

        Else
            Throw New Exception("Parametro tipo in fnMdbDbType non valido")

        End If

    End Function


#End Region


#Region "Funzione chiamate dagli oggetti"

    Public Function lstTableFieldLinked(tableName As String) As Dictionary(Of String, List(Of String))
        Dim lstRis As New Dictionary(Of String, List(Of String))(New ndGen.clsCaseInsensitiveEqualityComparer)
        Dim fldId As String

        fldId = getFieldNameFK(tableName)

        'verifico le tabelle foglia
        For Each tab As clsMdbTab In lstTab.Values
            For Each fld As clsMdbTab.clsField In tab.lstCampi.Values

                ' A field links to the table when it equals the FK name or extends it with "__".
                ' For example, with fldId "id_Ordini", both "id_Ordini" and "id_Ordini__origine"
                ' match. The table itself is included if it has such a field.
                If (fld.name.Equals(fldId, StringComparison.OrdinalIgnoreCase) OrElse _
                            fld.name.StartsWith(fldId & "__", StringComparison.OrdinalIgnoreCase)) Then

                    If (Not lstRis.ContainsKey(tab.name)) Then
                        lstRis.Add(tab.name, New List(Of String))
                    End If

                    lstRis(tab.name).Add(fld.name)


                End If

            Next

        Next

        Return lstRis

    End Function

    Public Function getFieldNameFK(tableName As String) As String
        ' Only one leading underscore is stripped. For example, "_Clienti" gives "id_Clienti" and
        ' "Ordini" gives "id_Ordini".
        If (tableName.StartsWith("_")) Then
            Return "id_" & tableName.Substring(1)
        Else
            Return "id_" & tableName
        End If
    End Function


    ''' <summary>
    ''' Verifico che tutti gli id eliminati non siano presenti in nessun campo 
    ''' in cui questi possano essere relazionati
    ''' </summary>
    Public Function fnCheckFK(dati As clsDati, soloDeleted As Boolean) As Dictionary(Of String, List(Of DataTable))
        Dim lstRis As New Dictionary(Of String, List(Of DataTable))(New ndGen.clsCaseInsensitiveEqualityComparer)
        Dim lstIdDeleted As New List(Of Long)

        For Each dr As DataRow In dati.lstRecord

            ' Without soloDeleted, every top-level id counts as deleted. With it, the top-level
            ' ids are never added.
            If Not soloDeleted Then
                lstIdDeleted.Add(CLng(dr("id")))
            End If

        Next

        'Cerco tutti gli id delle tabelle relazionate molti a uno
        'che siano foglia
        For Each dbt As clsDati In dati.lstTabelleMolti.Values

            For Each dr As DataRow In dbt.lstRecord

                If (soloDeleted AndAlso Not CBool(dr("deleted"))) Then
                    'riga non eliminata: la salto
                Else
                    lstIdDeleted.Add(CLng(dr("id")))
                End If

            Next

        Next

        'Gestione relazioni uno a molti
        fnVerificaFKRic(dati, lstIdDeleted, lstRis, soloDeleted)

        Return lstRis

    End Function

    ''' <summary>
    ''' Analizzando ricorsivamente tutte le tabelle collegate come relazione 
    ''' 1-a-Molti con la tabella riferita dai dati, va a verificare che tutte 
    ''' le relazioni vadano a puntare righe attive
    ''' </summary>
    Private Sub fnVerificaFKRic(dati As clsDati, lstIdDeleted As List(Of Long), ByRef lstDTRis As Dictionary(Of String, List(Of DataTable)), soloDeleted As Boolean)

        Dim lstTabCampi As Dictionary(Of String, List(Of String))
        Dim strListaId As String
        Dim lstRisTmp As List(Of DataTable)

        If (dati.lstRecord.Count = 0) Then
            'non ho id da verificare
            Exit Sub
        End If

        'Carico l'elenco delle tabelle e dei campi che possono avere collegamento con la tabella padre
        lstTabCampi = lstTableFieldLinked(dati.nomeTabella)

        'Compongo la stringa con gli id della tabella padre da cercare nelle figlie
        If (soloDeleted) Then
            ' With soloDeleted, the top table is never checked against its children; only the
            ' subtables below it are. The recursion still continues.
            If (IsNothing(dati.tabPadre)) Then
                'la tabella analizzata è la tabella top Esco
                strListaId = ""
            Else
                strListaId = _ienumarable_datarow.ndToString(dati.lstRecord, "id", AddressOf filtroSoloDeleted, False)
            End If

        Else
            strListaId = _ienumarable_datarow.ndToString(dati.lstRecord, "id", Nothing, False)

        End If


        ' An empty id list means no query is run for this level.
        If (strListaId <> "") Then

            'Cerco tutti gli id delle tabelle trovate in lstTabCampi che corrispondono agli id trovati in strListaId
            lstRisTmp = fnVerificaFK(lstIdDeleted, lstTabCampi, strListaId)
            If (lstRisTmp.Count > 0) Then
                ' A table name may appear only once in the whole tree. A second Add with the same
                ' name throws.
                lstDTRis.Add(dati.nomeTabella, lstRisTmp)
            End If

        End If


        'controllo eventuali sottotabelle
        If Not IsNothing(dati.lstTabelleMolti) Then

            For Each datiDett As clsDati In dati.lstTabelleMolti.Values

                fnVerificaFKRic(datiDett, lstIdDeleted, lstDTRis, soloDeleted)

            Next

        End If

    End Sub

    Private Function fnVerificaFK(lstIdDeleted As List(Of Long), lstTabelleCampi As Dictionary(Of String, List(Of String)), strListaId As String) As List(Of DataTable)
        Dim lstRis As New List(Of DataTable)
        Dim cmd As New OleDbCommand(""), dr As DataRow
        Dim dt As DataTable
        Dim strWhere As String
        Dim campi As List(Of String)

        'Cerco tutti gli id delle tabelle trovate in lstTabCampi che corrispondono agli id trovati in strListaId
        For Each kvp As KeyValuePair(Of String, List(Of String)) In lstTabelleCampi

            campi = kvp.Value

            ' strListaId goes straight after " in ", so it must already be a parenthesized list.
            ' campi always has at least one entry, because a list is only created when a field is
            ' added to it.
            strWhere = campi(0) & " in " & strListaId

            For i = 1 To campi.Count - 1
                strWhere &= " or " & campi(i) & " in " & strListaId
            Next

            'Costruisco la query e la eseguo
            'poi verifico che non ci sia nessun id eliminato
            cmd.CommandText = "select id from " & kvp.Key & " where " & strWhere
            dt = fnExeDT(cmd)
            dt.TableName = kvp.Key

            ' The loop runs backwards so RemoveAt does not shift rows that have not been visited
            ' yet.
            For i = dt.Rows.Count - 1 To 0 Step -1

                dr = dt.Rows(i)

                ' A referencing row whose own id is also being deleted does not block the
                ' deletion, so it is dropped from the result.
                If (lstIdDeleted.Contains(CLng(dr("id")))) Then
                    dt.Rows.RemoveAt(i)
                End If

            Next

            If (dt.Rows.Count > 0) Then
                lstRis.Add(dt)
            End If

        Next

        Return lstRis

    End Function


    Private Function filtroSoloDeleted(dr As DataRow) As Boolean
        Return CBool(dr("deleted"))
    End Function

#End Region


#Region "Generatori oggetti Command MDB"

    Public Function getCmdInsert(tableName As String, values As Dictionary(Of String, Object), ParamArray colDaEscludere() As String) As OleDbCommand

        Dim cmd As New OleDbCommand
        Dim lstCampi As Dictionary(Of String, clsMdbTab.clsField)
        Dim campi As New System.Text.StringBuilder(250)
        Dim valori As New System.Text.StringBuilder(250)
        ' The table must have been loaded by fnLoadInfoTabelle; an unknown name throws. Keys that
        ' are not fields of the table, or that are excluded, are silently ignored.
        Dim tab As clsMdbTab = lstTab(tableName)

        lstCampi = tab.lstCampi

        For Each kvp As KeyValuePair(Of String, Object) In values
            'controllo che il campo compreso nella lista
            If (lstCampi.ContainsKey(kvp.Key) AndAlso Not _string.ndIsInList(kvp.Key, True, colDaEscludere)) Then

                ' The column, the placeholder and the parameter are appended in the same
                ' iteration. This keeps the positional order of the parameters equal to the
                ' placeholder order.
                If (campi.Length = 0) Then
                    campi.Append(kvp.Key)
                    valori.Append("@" & kvp.Key)
                Else
                    campi.Append(", " & kvp.Key)
                    valori.Append(", @" & kvp.Key)
                End If

                cmd.Parameters.Add("@" & kvp.Key, lstCampi(kvp.Key).dataType).Value = kvp.Value

            End If

        Next

        cmd.CommandText = "Insert Into " & tableName & " (" & campi.ToString & ") Values (" & valori.ToString & ")"
        Return cmd

    End Function

    ''' <summary>
    ''' Genera il comando insert a partire dai dati
    ''' </summary>
    Public Shared Sub fnCmdInsert(cmdInsert As OleDbCommand, dr As DataRow, ParamArray colDaEscludere() As String)

        fnCmdInsert(cmdInsert, dr.Table.TableName, dr, colDaEscludere)

    End Sub

    ''' <summary>
    ''' Genera il comando insert a partire dai dati
    ''' </summary>
    Public Shared Sub fnCmdInsert(cmdInsert As OleDbCommand, tabDest As String, dr As DataRow, ParamArray colDaEscludere() As String)

        Dim campi As String = fnGeneraStringaCampi(dr, colDaEscludere)
        Dim parametri As String = fnGeneraStringaParametri(dr, colDaEscludere)

        fnAggiungiParametriMdb(cmdInsert, dr, colDaEscludere)

        cmdInsert.CommandText = "Insert Into " & tabDest & " (" & campi & ") Values (" & parametri & ")"

    End Sub


    Public Function getCmdUpdate(tableName As String, key As String, values As Dictionary(Of String, Object), ParamArray colDaEscludere() As String) As OleDbCommand

        Dim cmd As New OleDbCommand
        Dim lstCampi As Dictionary(Of String, clsMdbTab.clsField)
        Dim campi As New System.Text.StringBuilder(250)
        Dim tab As clsMdbTab = lstTab(tableName)

        lstCampi = tab.lstCampi

        For Each kvp As KeyValuePair(Of String, Object) In values
            'controllo che il campo compreso nella lista
            If (lstCampi.ContainsKey(kvp.Key) AndAlso Not _string.ndIsInList(kvp.Key, True, colDaEscludere)) Then

                If (kvp.Key.Equals(key, StringComparison.OrdinalIgnoreCase)) Then
                    'lo skippo perchè la chiave non posso modificarla
                ElseIf (campi.Length = 0) Then
                    campi.Append(kvp.Key & "=@" & kvp.Key)
                Else
                    campi.Append(", " & kvp.Key & "=@" & kvp.Key)
                End If

                If Not kvp.Key.Equals(key, StringComparison.OrdinalIgnoreCase) Then cmd.Parameters.Add("@" & kvp.Key, lstCampi(kvp.Key).dataType).Value = kvp.Value

            End If

        Next

        cmd.Parameters.Add("@" & key, lstCampi(key).dataType).Value = values(key)
        cmd.CommandText = "Update " & tableName & " set " & campi.ToString & " where " & key & "=@" & key
        Return cmd


    End Function

    Public Shared Sub fnCmdUpdate(cmdDaModificare As OleDbCommand, dr As DataRow)

        fnCmdUpdate(cmdDaModificare, dr.Table.TableName, "id", dr)

    End Sub

    Public Shared Sub fnCmdUpdate(cmdDaModificare As OleDbCommand, chiave As String, dr As DataRow, ParamArray colDaEscludere() As String)

        fnCmdUpdate(cmdDaModificare, dr.Table.TableName, chiave, dr, colDaEscludere)

    End Sub

    Public Shared Sub fnCmdUpdate(cmdDaModificare As OleDbCommand, tabDest As String, chiave As String, dr As DataRow, ParamArray colDaEscludere() As String)

        Dim campi As String = fnGeneraStringaCampiUpdate(dr, chiave, colDaEscludere)

        ' OleDb binds parameters by position, not by name. These parameters are added in the same
        ' column order and with the same exclusions as the SET list built above, so each value
        ' lands on its own placeholder.
        fnAggiungiParametriMdb(cmdDaModificare, dr, colDaEscludere, chiave)

        cmdDaModificare.CommandText = "Update " & tabDest & " set " & campi & " where " & chiave & "=@" & chiave

        ' The key parameter is added last because the WHERE placeholder is the last one in the
        ' text. It is typed Integer, so key values must fit in 32 bits.
        cmdDaModificare.Parameters.Add("@" & chiave, OleDbType.Integer).Value = dr(chiave)

    End Sub

#End Region

    Private Sub fnLoadInfoTabelle()

        Dim lstRec As New List(Of Object())
        Dim dr() As Object, strNome As String

        _LstTab = New Dictionary(Of String, clsMdbTab)(New ndGen.clsCaseInsensitiveEqualityComparer)

        ' Type 1 rows are local tables, and names starting with MSys are the system tables. Jet
        ' compares text without regard to case, so "MSYS" also filters "MSys".
        fnExeReader(lstRec, "SELECT name FROM MSysObjects WHERE Type =1  AND Left([Name],4)<>""MSYS""")

        For Each dr In lstRec
            strNome = CStr(dr(0))
            _LstTab.Add(strNome, New clsMdbTab(strNome, Me))
        Next

    End Sub

#Region "Funzioni di Utilità Private"

    ''' <summary>
    ''' Genera la stringa di campi separati da', ''
    ''' </summary>
    Private Shared Function fnGeneraStringaCampi(dr As DataRow, ParamArray colDaEscludere() As String) As String

        Dim dc As DataColumnCollection = dr.Table.Columns
        Dim sb As New System.Text.StringBuilder(150)
        Dim i As Integer

        If dc.Count = 0 Then Return ""

        For i = 0 To dc.Count - 1

            If Not _string.ndIsInList(dc(i).ColumnName, True, colDaEscludere) Then

                sb.Append(dc(i).ColumnName)
                sb.Append(", ")
            End If

        Next

        ' This removes the trailing ", ". At least one column must survive the exclusions;
        ' otherwise the length becomes -2 and the assignment throws.
        sb.Length = sb.Length - 2
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Genera la stringa parametrica
    ''' </summary>
    Private Shared Function fnGeneraStringaParametri(dr As DataRow, ParamArray colDaEscludere() As String) As String

        Dim dc As DataColumnCollection = dr.Table.Columns
        Dim sb As New System.Text.StringBuilder(150)
        Dim i As Integer

        If dc.Count = 0 Then Return ""

        For i = 0 To dc.Count - 1
            If Not _string.ndIsInList(dc(i).ColumnName, colDaEscludere) Then

                sb.Append("@")
                sb.Append(dc(i).ColumnName)
                sb.Append(", ")

            End If

        Next

        ' This removes the trailing ", ". If every column is excluded, the length becomes -2 and
        ' the assignment throws.
        sb.Length = sb.Length - 2
        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Aggiunge all'oggetto command passato i parametri relativi ai campi contenuti 
    ''' in "dr"
    ''' </summary>
    ''' <param name="cmd">oggetto command da impostare</param>
    ''' <param name="dr">Datarow passata per aggiungere i campi</param>
    ''' <param name="lstColDaEscludere">lista dei campi da escludere</param>
    Private Shared Sub fnAggiungiParametriMdb(cmd As OleDbCommand, dr As DataRow, lstColDaEscludere() As String, Optional chiaveDaEscludere As String = "")

        Dim dc As DataColumnCollection = dr.Table.Columns, i As Integer, p As OleDbParameter

        For i = 0 To dc.Count - 1

            If (dc(i).ColumnName.Equals(chiaveDaEscludere, StringComparison.OrdinalIgnoreCase)) Then
                'Escludo il parametro
            ElseIf (Not _string.ndIsInList(dc(i).ColumnName, lstColDaEscludere)) Then

                p = New OleDbParameter
                p.ParameterName = "@" & dc(i).ColumnName
                ' Every column of the row must have a type that fnMdbDbType maps; any other type,
                ' such as TimeSpan, throws here.
                p.OleDbType = clsMdbDb.fnMdbDbType(dr.Table.Columns(i).DataType)
                p.Value = dr(i)
                cmd.Parameters.Add(p)


            End If

        Next

    End Sub

    Private Shared Function fnGeneraStringaCampiUpdate(dr As DataRow, chiave As String, ParamArray lstColDaEscludere() As String) As String

        Dim dc As DataColumnCollection = dr.Table.Columns, sb As New System.Text.StringBuilder(250), i As Integer

        If dc.Count = 0 Then Return ""

        For i = 0 To dc.Count - 1

            If Not dc(i).ColumnName.Equals(chiave, StringComparison.OrdinalIgnoreCase) Then

                If (Not _string.ndIsInList(dc(i).ColumnName, lstColDaEscludere)) Then

                    sb.Append(dc(i).ColumnName)
                    sb.Append("=@")
                    sb.Append(dc(i).ColumnName)
                    sb.Append(", ")

                End If

            End If

        Next

        ' The key column never appears in the SET list. If no other column is left, the length
        ' becomes -2 and the assignment throws.
        sb.Length = sb.Length - 2
        Return sb.ToString()

    End Function

#End Region


End Class

End Namespace
