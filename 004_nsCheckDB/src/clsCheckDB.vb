' Validates a database described by a clsSqlDb against its naming and data conventions and returns
' the findings as a clsAvvisi list of messages. fnCheckName inspects table and field metadata in
' _db.lstTab, plus one query on _list per ls_ field, while fnCheckValue reads the table contents.
' Both public methods replace the shared avvisi field, and every private check appends to it. The
' checks rely on the naming rules in the extension module: a table with no underscore after its
' first character is a parent, and a table such as ordini_righe is a child of ordini.
Imports ns
Imports ns.nsDB
Imports System.Data.SqlClient

Public Class clsCheckDB
    ''' <summary>
    ''' Schema and query access used by every check, supplied by the caller.
    ''' </summary>
    Private _db As clsSqlDb
    Public Sub New(ByVal db As clsSqlDb)
        _db = db
    End Sub
    ''' <summary>
    ''' Collector for the current run; each public method creates a new one, so the instance
    ''' returned by an earlier call keeps its own messages.
    ''' </summary>
    Private avvisi As clsAvvisi

    Public Function fnCheckName() As clsAvvisi
        avvisi = New clsAvvisi
        ' The checks run in sequence inside one Try, so an exception from any of them skips the
        ' ones after it; its full text becomes one more message, and the messages gathered so far
        ' are still returned.
        Try
            'Verifica denominazione tabelle (v 1.1)
            checkNomeTabella()
            'Verifica nome tabella che gestisce una relazione 1-molti
            checkNomeTabMolti()
            'Check dei campi obbligatori
            checkCampiObbligatori()
            'Verifica che il nome dei campi sia univoco in tabella padre e in tutte le tabelle figlio
            checkNomiCampiUnivociInRecord()
            'Check nome salvato nel campo e nome FK
            checkFK()
        Catch ex As Exception
            avvisi.add(ex.ToString)
        End Try
        Return avvisi
    End Function
    Public Function fnCheckValue() As clsAvvisi
        avvisi = New clsAvvisi
        ' checkIdUnivoci must run before checkFKvalue, because it fills lstId, which checkFKvalue
        ' reads to validate foreign key values.
        Try
            'Determinazione MaxId
            checkMaxId()
            'Verifica unicità del valore del campo id
            checkIdUnivoci()
            'Validazione del valore del campo id_Padre
            checkIdPadre()
            'Validazione del valore del campo RIga
            checkNRiga()
            'Validazione dei valori delle FK
            checkFKvalue()
        Catch ex As Exception
            avvisi.add(ex.ToString)
        End Try
        Return avvisi
    End Function

    'Verifico denominazione tabelle, se non è in minuscolo il prefisso è "_"
    Private Sub checkNomeTabella()
        ' A table named _x and a table named x clash; such a pair is reported twice, once when
        ' each of the two tables is visited.
        For Each tab As clsSqlTab In _db.lstTab.Values
            If tab.name.Substring(0, 1) = "_" Then
                If _db.lstTab.ContainsKey(tab.name.Substring(1)) Then avvisi.add("Il nome della tabella " & tab.name & " è in conflitto con il nome della tabella " & tab.name.Substring(1))
            Else
                If _db.lstTab.ContainsKey("_" & tab.name) Then avvisi.add("Il nome della tabella " & tab.name & " è in conflitto con il nome della tabella _" & tab.name)
            End If
        Next
        ' The four system tables must exist, with exact key matches in lstTab.
        If Not _db.lstTab.ContainsKey("_id") Then avvisi.add("La tabella di sistema _id non è presente nel _db")
        If Not _db.lstTab.ContainsKey("_list") Then avvisi.add("La tabella di sistema _list non è presente nel _db")
        If Not _db.lstTab.ContainsKey("_users") Then avvisi.add("La tabella di sistema _users non è presente nel _db")
        If Not _db.lstTab.ContainsKey("_settings") Then avvisi.add("La tabella di sistema _settings non è presente nel _db")
    End Sub
    Private Sub checkNomeTabMolti()
        For Each tab As clsSqlTab In _db.lstTab.Values
            If Not tab.isUno Then
                ' The parent name is the text before the first underscore, e.g. ordini_righe gives
                ' ordini, which must exist as a table.
                Dim nomeTabPadre = tab.name.Substring(0, tab.name.IndexOf("_"))
                If Not _db.lstTab.ContainsKey(nomeTabPadre) Then avvisi.add("Tabella padre " & nomeTabPadre & " non trovata")
            End If
        Next
    End Sub
    ''' <summary>
    ''' Every table needs a non-nullable bigint id; child tables also need a non-nullable bigint
    ''' id_Padre and a non-nullable smallint nRiga, each checked by isPresent for name, type and
    ''' nullability.
    ''' </summary>
    Private Sub checkCampiObbligatori()
        For Each tab As clsSqlTab In _db.lstTab.Values
            Dim fields = tab.lstCampi
            If tab.isUno Then
                'Tabella padre
                If Not isPresent(fields, "id", SqlDbType.BigInt, False) Then
                    avvisi.add("Campo id non presente, di tipo <> bigint o con nullable=true per la tabella " & tab.name)
                End If
            Else
                'Tabella figlio
                If Not isPresent(fields, "id", SqlDbType.BigInt, False) Then
                    avvisi.add("Campo id non presente, di tipo <> bigint o con nullable=true per la tabella " & tab.name)
                End If
                If Not isPresent(fields, "id_Padre", SqlDbType.BigInt, False) Then
                    avvisi.add("Campo id_Padre non presente, di tipo <> bigint o con nullable=true per la tabella " & tab.name)
                End If
                If Not isPresent(fields, "nRiga", SqlDbType.SmallInt, False) Then
                    avvisi.add("Campo nRiga non presente, di tipo <> smallint o con nullable=true per la tabella " & tab.name)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' For each parent table, field names across the parent and all its children must be distinct,
    ''' apart from the structural fields id, id_Padre and nRiga.
    ''' </summary>
    Private Sub checkNomiCampiUnivociInRecord()
        For Each tab As clsSqlTab In _db.lstTab.Values
            If Not tab.isUno() Then Continue For
            'Salvo il name dei campi presenti in tab e il name della tabella che contiene il campo
            Dim fields As New Dictionary(Of String, String)
            For Each tabFiglio In _db.lstTab.Values
                ' getParentName returns a parent's own name, so the parent itself is included here
                ' along with its children.
                If getParentName(tabFiglio) = tab.name Then
                    For Each fld In tabFiglio.lstCampi.Values
                        If Not _string.ndIsInList(fld.name, True, "id", "id_Padre", "nRiga") Then
                            If fields.ContainsKey(fld.name) Then
                                ' fields maps each name to the first table found with it, so the
                                ' message names the later table first and then the earlier one.
                                avvisi.add("Il campo " & fld.name & " è presente sia nella tabella " & tabFiglio.name & " sia nella tabella " & fields(fld.name))
                            Else
                                fields.Add(fld.name, tabFiglio.name)
                            End If
                        End If
                    Next
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Field names encode foreign keys: ls_ fields point to a list in _list and id_ fields other
    ''' than id_Padre point to a table, with getFkTableName extracting the target name.
    ''' </summary>
    Private Sub checkFK()
        For Each tab As clsSqlTab In _db.lstTab.Values
            For Each fld In tab.lstCampi
                If fld.Key.StartsWith("ls_") Then
                    If fld.Value.dataType <> SqlDbType.SmallInt Then avvisi.add("Il campo " & fld.Key & " deve essere di tipo smallint")
                    'Verifico che la lista sia presente in _list
                    Dim cmd As New SqlCommand("select count(*) from _list where nameList=@nameList")
                    cmd.Parameters.Add("@nameList", SqlDbType.VarChar).Value = fld.Value.getFkTableName
                    If _db.fnExeScalar(cmd) = 0 Then
                        avvisi.add("La tabella _list non contiene la lista " & fld.Value.getFkTableName & ". Il campo " & fld.Key & " non ha quindi un nome valido")
                    End If
                End If
                If fld.Key.StartsWith("id_", StringComparison.CurrentCultureIgnoreCase) AndAlso Not fld.Key.Equals("id_Padre", StringComparison.CurrentCultureIgnoreCase) Then
                    If fld.Value.dataType <> SqlDbType.BigInt Then avvisi.add("Il campo " & fld.Key & " deve essere di tipo bigint")
                    'Verifico che il nome del campo corrisponda al nome della tabella
                    Dim nomeTabella As String = fld.Value.getFkTableName
                    ' The target may be stored either as nomeTabella or as _nomeTabella; the field
                    ' is reported only when both are missing.
                    If Not _db.lstTab.ContainsKey(nomeTabella) Then
                        If Not _db.lstTab.ContainsKey("_" & nomeTabella) Then
                            avvisi.add("La tabella " & nomeTabella & " non esiste. La tabella _" & nomeTabella & " non esiste. Il campo " & fld.Key & " della tabella " & tab.name & " deve puntare ad una tabella esistente")
                        End If
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Maps every id value read by checkIdUnivoci to the first table that held it; checkFKvalue
    ''' reads it afterwards to validate id_ values.
    ''' </summary>
    Dim lstId As Dictionary(Of Long, String)
    Private Sub checkIdUnivoci()
        'Il valore del campo id è unico
        lstId = New Dictionary(Of Long, String)
        For Each tab As clsSqlTab In _db.lstTab.Values
            If tab.lstCampi.ContainsKey("id") Then
                Dim lst As New List(Of Object())
                _db.fnExeReader(lst, "select id from " & tab.name)
                For i = 0 To lst.Count - 1
                    ' Ids must be unique across the whole database, so a value repeated within one
                    ' table is also reported, with that table named twice.
                    If lstId.ContainsKey(lst(i)(0)) Then
                        avvisi.add("Il valore del campo id " & lst(i)(0) & " è presente in più di una tabella: " & tab.name & " e " & lstId(lst(i)(0)))
                    Else
                        lstId.Add(lst(i)(0), tab.name)
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Compares the largest id across all tables except _id with the largest id stored in _id,
    ''' which must be higher.
    ''' </summary>
    Private Sub checkMaxId()
        'Check max id e max Id in _id
        Dim maxId As Long = -1
        Dim maxId_id As Long = -1
        For Each tab As clsSqlTab In _db.lstTab.Values
            If tab.lstCampi.ContainsKey("id") Then
                If tab.name.Equals("_id", StringComparison.OrdinalIgnoreCase) Then
                    ' _object.nvl gets -1 as the fallback, the same value both maxima start from.
                    maxId_id = _object.nvl(_db.fnExeScalar("select max(id) from _id"), -1)
                Else
                    maxId = Math.Max(maxId, _object.nvl(_db.fnExeScalar("select max(id) from " & tab.name), -1))
                End If
            End If
        Next
        ' Example: data tables reach 150; _id holding 150 or less gives the second warning, 151
        ' passes, and an empty _id asks for a value >= 151. With no data at all maxId stays -1 and
        ' the message asks for >= 0.
        If maxId_id = -1 Then
            avvisi.add("Attenzione: la tabella _id è vuota; inserire un valore >= " & maxId + 1)
        ElseIf maxId_id <= maxId Then
            avvisi.add("Attenzione: la tabella _id contiene un valore <= maxId: " & maxId_id & " <= " & maxId)
        End If
    End Sub
    ''' <summary>
    ''' For each parent table, every id_Padre value in its child tables must match an id of that
    ''' parent.
    ''' </summary>
    Private Sub checkIdPadre()
        For Each tabPadre In _db.lstTab.Values
            If Not tabPadre.isUno Then Continue For 'escludo le tabelle che non sono una 1
            'Il valore del campo id_Padre esiste nella tabella padre
            If tabPadre.lstCampi.ContainsKey("id") Then
                'Carico tutti i valori di id in _hshId
                Dim lst As New List(Of Object())
                _db.fnExeReader(lst, "select id from " & tabPadre.name)
                ' Parent ids go into a HashSet so each child value is checked with one lookup.
                Dim _hshIdPadri As New HashSet(Of Long)
                For i = 0 To lst.Count - 1
                    _hshIdPadri.Add(lst(i)(0))
                Next
                'Carico tutti i valori di id_Padre delle tabelle figlio di tabPadre
                For Each tabFiglio In _db.lstTab.Values
                    ' The second condition excludes the parent itself, which getParentName would
                    ' otherwise match.
                    If getParentName(tabFiglio) = tabPadre.name AndAlso tabFiglio.name <> tabPadre.name Then
                        _db.fnExeReader(lst, "select id_Padre from " & tabFiglio.name)

                        For i = 0 To lst.Count - 1
                            If Not _hshIdPadri.Contains(lst(i)(0)) Then
                                avvisi.add("Il valore del campo id_Padre " & lst(i)(0) & " della tabella " & tabFiglio.name & " non è valido")
                            End If
                        Next
                    End If
                Next
            End If
        Next
    End Sub
    Private Sub checkNRiga()
        'Verifico che nella tabella non ci siano due righe con uguale idPadre, nRiga
        For Each t In _db.lstTab.Values
            If t.isUno Then Continue For
            Dim cmd As New SqlCommand
            ' Grouping by id_Padre and nRiga keeps only pairs used by more than one row; only the
            ' first such pair goes into the message, even when there are several.
            cmd.CommandText = "select id_Padre, nRiga from " & t.name & " group by id_Padre, nRiga having count(*) > 1"
            Dim dt = _db.fnExeDT(cmd)
            If dt.Rows.Count > 0 Then
                avvisi.add("La tabella " & t.name & " contiene valori duplicati per la chiave id_Padre, nRiga (" & dt.Rows(0)("id_Padre") & ", " & dt.Rows(0)("nRiga") & ")")
            End If
        Next
    End Sub
    ''' <summary>
    ''' Checks each distinct value of the id_ fields other than id_Padre against lstId; nulls are
    ''' skipped and a value that no table uses as an id is reported.
    ''' </summary>
    Private Sub checkFKvalue()
        For Each t In _db.lstTab.Values
            For Each fld In t.lstCampi.Values
                If fld.name.StartsWith("ls_") Then
                ElseIf fld.name.StartsWith("id_") Then
                    If fld.name.Equals("id_Padre", StringComparison.OrdinalIgnoreCase) Then Continue For
                    'Verifico tutti i valori della chiave esterna
                    Dim lst As New List(Of Object())
                    _db.fnExeReader(lst, "select distinct " & fld.name & " from " & t.name)
                    For Each rg In lst
                        If IsDBNull(rg(0)) Then
                            'Null
                        ElseIf Not lstId.ContainsKey(rg(0)) Then
                            avvisi.add("Il valore del campo " & fld.name & " " & rg(0) & " della tabella " & t.name & " non è valido")
                        Else
                            'Verifico che la tabella a cui punta il campo id_ esista
                            If Not lstId(rg(0)).Equals(fld.getFkTableName, StringComparison.OrdinalIgnoreCase) Then
                                If Not lstId(rg(0)).Equals("_" & fld.getFkTableName, StringComparison.OrdinalIgnoreCase) Then
                                    'FK punta a tabella non valida
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' True only if the field exists with exactly the given type and the given nullability; a
    ''' mismatch in either returns False.
    ''' </summary>
    Private Function isPresent(ByVal fields As Dictionary(Of String, clsSqlTab.clsField), campo As String, tipoCampo As SqlDbType, nullable As Boolean) As Boolean
        If Not fields.ContainsKey(campo) Then
            Return False
        Else
            Dim fld = fields(campo)
            If fld.dataType <> tipoCampo Then
                Return False
            ElseIf fld.nullable <> nullable Then
                Return False
            Else
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Ordered list of warning messages.
    ''' </summary>
    Public Class clsAvvisi
        Private lst As List(Of String)
        Public Sub New()
            lst = New List(Of String)
        End Sub
        Public Sub add(messaggio As String)
            ' Messages beyond the first 20000 are dropped without notice.
            If lst.Count < 20000 Then lst.Add(messaggio)
        End Sub
        Public Overrides Function ToString() As String
            ' An empty list prints as OK; otherwise each message is followed by a CRLF.
            If lst.Count = 0 Then Return "OK"
            Dim sb As New System.Text.StringBuilder(10000)
            For Each r In lst
                sb.Append(r & vbCrLf)
            Next
            Return sb.ToString
        End Function
    End Class

End Class
