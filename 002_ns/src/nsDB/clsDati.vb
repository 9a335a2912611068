' Holds the records of one named table in memory as DataRow objects. At the root only, it also
' holds child tables keyed case-insensitively by name, which gives a two-level parent/child
' document. Rows are created and given ids through an iDatiGest that is either resolved from the
' Unity container or passed in, and child rows take id_Padre from the root's first record.
' Deleting drops rows flagged created and marks the other rows deleted. Custom serialization
' writes the root and its children recursively into one byte array, which the deserializing
' constructor reads back in the same order.
Imports System.Data.SqlClient
Imports System.Security.Permissions
Imports System.Runtime.Serialization
Imports Microsoft.Practices.Unity

Namespace nsDB
Public Module _gen
    Public ndFilterGest As New clsFilterGest
End Module
<Serializable()> _
Public Class clsDati
    Implements ISerializable
    Public nomeTabella As String
    Public tabPadre As clsDati
    Public lstRecord As New List(Of System.Data.DataRow)
    ''' <summary>
    ''' Set only on a root, so Nothing here is what marks a table as a child; blnFiglio relies on
    ''' this.
    ''' </summary>
    Public lstTabelleMolti As Dictionary(Of String, clsDati)
    Private _gest As iDatiGest

    ''' <summary>
    ''' Resolves iDatiGest from the shared container ui; the other overload lets the caller supply
    ''' it.
    ''' </summary>
    Public Sub New(nomeTabella As String, tabPadre As clsDati)
        Me.New(nomeTabella, tabPadre, ui.Resolve(Of iDatiGest)())
    End Sub

    ''' <summary>
    ''' La lista delle tabelle figlio viene creata solo nel padre
    ''' </summary>
    Public Sub New(nomeTabella As String, tabPadre As clsDati, datiGest As iDatiGest)
        Me.nomeTabella = nomeTabella
        Me.tabPadre = tabPadre
        _gest = datiGest
        If IsNothing(tabPadre) Then lstTabelleMolti = New Dictionary(Of String, clsDati)(New ndGen.clsCaseInsensitiveEqualityComparer)
    End Sub

    ''' <summary>
    ''' The deserializing constructor always rebuilds a root. It resolves its own iDatiGest and
    ''' reads the whole tree from the single "data" byte array that GetObjectData stored.
    ''' </summary>
    Public Sub New(info As SerializationInfo, context As StreamingContext)
        _gest = ui.Resolve(Of iDatiGest)()
        lstTabelleMolti = New Dictionary(Of String, clsDati)(New ndGen.clsCaseInsensitiveEqualityComparer)
        Dim br As New ns.nsSerialize.clsBinaryReader(DirectCast(info.GetValue("data", GetType(Byte())), Byte()))
        fnDeserialize(br, Nothing)
    End Sub

    Private Sub fnDeserialize(br As ns.nsSerialize.clsBinaryReader, tabPadre As clsDati)
        Dim nFigli As Integer
        Dim isFiglio As Boolean
        Dim nRecord As Integer
        ' The assert stays in force until this method returns, so it covers the fnNewRowEx calls
        ' that build each row.
        Dim perm As New SqlClientPermission(PermissionState.Unrestricted)
        perm.Assert()
        nRecord = 0
        isFiglio = Not IsNothing(tabPadre)
        ' Reads in the order fnSerialize writes: table name, record count, each record, child
        ' count, then each child.
        br.fnLeggi(nomeTabella)
        br.fnLeggi(nRecord)
        If nRecord > 0 Then
            For i As Integer = 0 To nRecord - 1
                ' Each row comes empty from iDatiGest for this table, with isFiglio telling it
                ' whether the table is a child, and is then filled from the stream.
                Dim dr As System.Data.DataRow = _gest.fnNewRowEx(nomeTabella, isFiglio)
                br.fnLeggi(dr)
                lstRecord.Add(dr)
            Next
        End If
        br.fnLeggi(nFigli)
        For i As Integer = 0 To nFigli - 1
            ' The child is created with Me as parent, so its lstTabelleMolti stays Nothing. Its
            ' own child count was written as 0, so the recursion ends there. Its name is read
            ' inside fnDeserialize before it is used as the dictionary key.
            Dim figlio As New clsDati("", Me)
            figlio.fnDeserialize(br, Me)
            lstTabelleMolti.Add(figlio.nomeTabella, figlio)
        Next
    End Sub

    Public Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
        ' Only a root can be serialized, because the stream always starts with a root followed by
        ' its children.
        If blnFiglio Then Throw New Exception("Non è possibile serializzare un clsDati figlio; passare il clsDati padre")
        Dim bw As New ns.nsSerialize.clsBinaryWriter
        fnSerialize(bw)
        info.AddValue("data", bw.ndDati())
    End Sub

    Private Sub fnSerialize(bw As ns.nsSerialize.clsBinaryWriter)
        bw.fnScrivi(nomeTabella)
        bw.fnScrivi(lstRecord.Count)
        If lstRecord.Count > 0 Then
            For i As Integer = 0 To lstRecord.Count - 1
                bw.fnScrivi(lstRecord(i))
            Next
        End If
        ' A child has no dictionary, so 0 is written for it; fnDeserialize reads a child count at
        ' every level and needs this value.
        If IsNothing(lstTabelleMolti) Then
            bw.fnScrivi(0)
        Else
            bw.fnScrivi(lstTabelleMolti.Count)
            For Each kv As KeyValuePair(Of String, clsDati) In lstTabelleMolti
                kv.Value.fnSerialize(bw)
            Next
        End If
    End Sub

    Default Public ReadOnly Property record(idx As Integer) As System.Data.DataRow
        Get
            Return lstRecord(idx)
        End Get
    End Property

    Default Public Property record(nomeCampo As String) As Object
        Get
            ' Access by field name always targets the first record, treating the table as a
            ' one-record table.
            Return lstRecord(0)(nomeCampo)
        End Get
        Set(value As Object)
            lstRecord(0)(nomeCampo) = value
        End Set
    End Property

    Public ReadOnly Property lstRecordF(blnDeleted As Boolean) As List(Of System.Data.DataRow)
        Get
            If blnDeleted Then
                ' With blnDeleted True the live lstRecord itself is returned. Otherwise a new
                ' filtered list is returned, so adding to that list does not change the table.
                Return lstRecord
            Else
                Return lstRecord.FindAll(Function(dr As System.Data.DataRow) dr("deleted") = False)
            End If
        End Get
    End Property

    Public ReadOnly Property id As Long
        Get
            ' Root only: the root id is its first record's id, which _newRow copies into each
            ' child row's id_Padre.
            If blnFiglio Then Throw New Exception("Funzione valida solo per la tabella uno")
            Return CLng(lstRecord(0)("id"))
        End Get
    End Property

    Public ReadOnly Property id(idx As Integer) As Long
        Get
            Return CLng(lstRecord(idx)(key))
        End Get
    End Property

    Public ReadOnly Property blnFiglio As Boolean
        Get
            Return IsNothing(lstTabelleMolti)
        End Get
    End Property

    Private ReadOnly Property key As String
        Get
            Return "id"
        End Get
    End Property

    ''' <summary>
    ''' Appends after the highest nRiga. Rows numbered 0, 1 and 4 give the new row 5, and an empty
    ''' table gives 0.
    ''' </summary>
    Public Function newRow(Optional lstDefault As Dictionary(Of String, Object) = Nothing) As System.Data.DataRow
        Dim nRiga As Integer = 0
        For Each dr As System.Data.DataRow In lstRecord
            If dr("nRiga") >= nRiga Then nRiga = CInt(dr("nRiga") + 1)
        Next
        Return _newRow(nRiga, lstDefault)
    End Function

    ''' <summary>
    ''' Inserts at nRigaInsert by shifting every row at or above it. With rows 0, 1, 2 and
    ''' nRigaInsert 1, the old rows become 0, 2, 3 and the new row takes 1.
    ''' </summary>
    Public Function newRow(nRigaInsert As Integer, Optional lstDefault As Dictionary(Of String, Object) = Nothing) As System.Data.DataRow
        For Each dr As System.Data.DataRow In lstRecord
            If dr("nRiga") >= nRigaInsert Then
                dr("nRiga") += 1
            End If
        Next
        Return _newRow(nRigaInsert, lstDefault)
    End Function

    Private Function _newRow(nRigaInsert As Integer, lstDefault As Dictionary(Of String, Object)) As System.Data.DataRow
        Dim dr As System.Data.DataRow = _gest.fnNewRowEx(nomeTabella, blnFiglio)
        dr(key) = _gest.fnNewId(nomeTabella)
        ' A child needs tabPadre to be a root with at least one record, otherwise the id getter
        ' throws. A root has no parent, so id_Padre is left unset.
        If Not IsNothing(tabPadre) Then dr("id_Padre") = tabPadre.id
        dr("nRiga") = nRigaInsert
        ' Scans from the end for the last row numbered below nRigaInsert and inserts after it,
        ' which keeps lstRecord ordered by nRiga if it already was. i reaching -1 means no such
        ' row exists, so the new row goes first.
        For i As Integer = lstRecord.Count - 1 To -1 Step -1
            If i = -1 Then
                lstRecord.Insert(0, dr)
                Exit For
            End If
            If lstRecord(i)("nRiga") < nRigaInsert Then
                lstRecord.Insert(i + 1, dr)
                Exit For
            End If
        Next
        ' Defaults are applied last, so they override id, nRiga or id_Padre when the dictionary
        ' names those columns.
        If Not IsNothing(lstDefault) Then fnSetDefault(dr, lstDefault)
        Return dr
    End Function

    Private Sub fnSetDefault(dr As System.Data.DataRow, lstDefault As Dictionary(Of String, Object))
        For Each kv As KeyValuePair(Of String, Object) In lstDefault
            ' Keys with no matching column are skipped rather than raising an error.
            If dr.Table.Columns.Contains(kv.Key) Then dr(kv.Key) = kv.Value
        Next
    End Sub

    Public Sub deleteRow(rowIndex As Integer)
        Dim dr As System.Data.DataRow = lstRecord(rowIndex)
        ' A row flagged created is removed outright; any other row stays in the list with deleted
        ' set to True.
        If dr("created") = True Then
            lstRecord.RemoveAt(rowIndex)
        Else
            dr("deleted") = True
        End If
    End Sub

    Public Sub deleteRowById(id As Long)
        ' An unknown id makes getRowIndex return -1, and lstRecord(-1) then throws.
        deleteRow(getRowIndex(id))
    End Sub

    Public Function getRowIndex(id As Long) As Integer
        For i As Integer = 0 To lstRecord.Count - 1
            If Not IsNothing(lstRecord(i)) AndAlso lstRecord(i)(key) = id Then Return i
        Next
        Return -1
    End Function

    Public Sub deleteAllRows()
        ' Walks backwards so that RemoveAt does not shift rows still to be visited.
        For i As Integer = lstRecord.Count - 1 To 0 Step -1
            If lstRecord(i)("created") = True Then
                lstRecord.RemoveAt(i)
            Else
                lstRecord(i)("deleted") = True
            End If
        Next
    End Sub

    Public Function getColInfo(colName As String) As iDatiGest.clsColInfo
        Return _gest.getColInfo(nomeTabella, colName)
    End Function

    Public Function getColumnsInfo() As Dictionary(Of String, iDatiGest.clsColInfo)
        Return _gest.getColumnsInfo(nomeTabella)
    End Function

    Public Function fnExists(id As Long, onlyNotDeleted As Boolean) As Boolean
        For Each dr As System.Data.DataRow In lstRecord
            ' Stops at the first row with this id. If that row is deleted and onlyNotDeleted is
            ' set, the answer is False without looking further.
            If dr("id") = id Then
                If dr("deleted") = False OrElse Not onlyNotDeleted Then Return True
                Return False
            End If
        Next
        Return False
    End Function

    Public Function fnExists(nomeCampo As String, value As Object, onlyNotDeleted As Boolean) As Boolean
        For Each dr As System.Data.DataRow In lstRecord
            ' Unlike the id overload, a deleted match is skipped and the scan goes on to later
            ' rows.
            If dr(nomeCampo) = value Then
                If dr("deleted") = False OrElse Not onlyNotDeleted Then Return True
            End If
        Next
        Return False
    End Function

    Public Function fnFindDataRow(nomeCampo As String, value As Object, onlyNotDeleted As Boolean) As System.Data.DataRow
        For Each dr As System.Data.DataRow In lstRecord
            If dr(nomeCampo) = value Then
                If dr("deleted") = False OrElse Not onlyNotDeleted Then Return dr
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Prepares a loaded root and its children to be saved as a copy. The root's first record and
    ''' every child record get new ids from iDatiGest and are flagged created, and each child's
    ''' id_Padre is set to the new root id. lstId maps each old id to its new one for the rewrite
    ''' below.
    ''' </summary>
    Public Sub fnModifyForCopy()
        Me("created") = True
        Dim newId As Long
        Dim lstId As New Dictionary(Of Long, Long)
        newId = _gest.fnNewId(nomeTabella)
        lstId.Add(id, newId)
        Me("id") = newId
        For Each t As clsDati In lstTabelleMolti.Values
            For i As Integer = 0 To t.lstRecord.Count - 1
                Dim newIdFiglio As Long = _gest.fnNewId(t.nomeTabella)
                lstId.Add(CLng(t.lstRecord(i)("id")), newIdFiglio)
                t.lstRecord(i)("id") = newIdFiglio
                t.lstRecord(i)("created") = True
                t.lstRecord(i)("id_Padre") = newId
            Next
        Next
        fnSostituisciId(Me, lstId)
        For Each t As clsDati In lstTabelleMolti.Values
            fnSostituisciId(t, lstId)
        Next
    End Sub

    Private Sub fnSostituisciId(t As clsDati, lstId As Dictionary(Of Long, Long))
        If t.lstRecord.Count > 0 Then
            For Each col As System.Data.DataColumn In t.lstRecord(0).Table.Columns
                If col.ColumnName.StartsWith("id_", StringComparison.OrdinalIgnoreCase) Then
                    ' Only columns whose second underscore-separated part equals this root's table
                    ' name are rewritten. For a root table Ordini, id_Ordini matches in every
                    ' table passed in, but id_Padre does not.
                    If col.ColumnName.Split("_"c)(1).Equals(nomeTabella, StringComparison.OrdinalIgnoreCase) Then
                        For i As Integer = 0 To t.lstRecord.Count - 1
                            Dim dr As System.Data.DataRow = t.lstRecord(i)
                            Try
                                ' Values missing from lstId, including nulls, raise inside the Try
                                ' and are left unchanged.
                                dr(col.ColumnName) = lstId(CLng(dr(col.ColumnName)))
                            Catch ex As Exception
                            End Try
                        Next
                    End If
                End If
            Next
        End If
    End Sub
End Class

''' <summary>
''' Per-table settings: blocchi, the names of required fields and default values, all keyed
''' case-insensitively; lstDefault has the same shape that newRow accepts.
''' </summary>
<Serializable()> _
Public Class clsDatiInfo
    Public blocchi As New clsBlocchi
    Public lstCampiObbligatori As New HashSet(Of String)(New ndGen.clsCaseInsensitiveEqualityComparer)
    Public lstDefault As New Dictionary(Of String, Object)(New ndGen.clsCaseInsensitiveEqualityComparer)
End Class
End Namespace
