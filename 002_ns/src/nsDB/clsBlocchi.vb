' Tracks which columns may not be changed, either for every record or for particular record ids,
' and which record ids may not be deleted. It then compares edited data with its old copy and adds
' an error to a clsLstErrori for each blocked change. The add methods fill the two dictionaries,
' and fnVerifica and isEditable only read them. A column-wide lock always wins over locks for
' single records.
Namespace nsDB
<Serializable()>
Public Class clsBlocchi
    ''' <summary>
    ''' Maps a column name to record id and description; key 0 stands for every record of that
    ''' column.
    ''' </summary>
    Private campiB As New Dictionary(Of String, Dictionary(Of Long, String))(New ndGen.clsCaseInsensitiveEqualityComparer)
    Private recordE As New Dictionary(Of Long, String)

    Sub addBloccaCampo(ByVal colName As String, ByVal descr As String)
        ' Removing first drops any per-record locks on the column, so the column-wide lock
        ' replaces them, and Add cannot hit a duplicate key.
        If campiB.ContainsKey(colName) Then campiB.Remove(colName)
        Dim x As New Dictionary(Of Long, String)
        x.Add(0, descr)
        campiB.Add(colName, x)
    End Sub

    Sub addBloccaCampoPerRecord(ByVal id As Long, ByVal colName As String, ByVal descr As String)
        ' Id 0 is reserved for the column-wide key, so real record ids must start at 1.
        If id < 1 Then Throw New Exception("id deve essere maggiore di 0")
        If campiB.ContainsKey(colName) Then
            ' The column is already locked for all records, so a per-record entry would add
            ' nothing; for a repeated id the first description is kept.
            If campiB(colName).ContainsKey(0) Then Exit Sub
            If Not campiB(colName).ContainsKey(id) Then campiB(colName).Add(id, descr)
        Else
            Dim x As New Dictionary(Of Long, String)
            x.Add(id, descr)
            campiB.Add(colName, x)
        End If
    End Sub

    Sub addBloccaEliminaRecord(ByVal id As Long, ByVal descr As String)
        If id < 1 Then Throw New Exception("id deve essere maggiore di 0")
        If Not recordE.ContainsKey(id) Then recordE.Add(id, descr)
    End Sub

    Public Sub fnVerifica(ByVal dati As clsDati, ByVal datiOld As clsDati, ByVal lstDefault As Dictionary(Of String, Object), ByVal ris As clsLstErrori)
        fnVerificaRic(dati, datiOld, lstDefault, ris)
        ' Checks the main data and then each child table, pairing it with the old child table
        ' under the same key.
        For Each canc In dati.lstTabelleMolti
            fnVerificaRic(canc.Value, datiOld.lstTabelleMolti(canc.Key), lstDefault, ris)
        Next

    End Sub

    Private Sub fnVerificaRic(ByVal dati As clsDati, ByVal datiOld As clsDati, ByVal lstDefault As Dictionary(Of String, Object), ByVal ris As clsLstErrori)
        ' An empty set has nothing to check, and this also keeps dati(0) below from being read
        ' when there are no rows.
        If dati.lstRecord.Count = 0 Then Exit Sub

        For Each campo In campiB
            If dati(0).Table.Columns.Contains(campo.Key) Then
                Dim colName As String = campo.Key
                Dim valDefault As Object
                ' For rows with no old copy, the value is compared with the default: the given
                ' one, else "" for string columns or DBNull otherwise. So a new row whose string
                ' column is still "" raises no error.
                If lstDefault.ContainsKey(campo.Key) Then
                    valDefault = lstDefault(colName)
                Else
                    If dati.lstRecord(0).Table.Columns(colName).DataType Is GetType(String) Then
                        valDefault = ""
                    Else
                        valDefault = DBNull.Value
                    End If
                End If

                For n = 0 To dati.lstRecord.Count - 1
                    Dim valOld
                    If IsNothing(datiOld(n)) Then
                        valOld = valDefault
                    Else
                        valOld = datiOld(n)(colName)
                    End If

                    ' Only an actual change counts; key 0 gives the column-wide description,
                    ' otherwise only ids locked on their own are reported.
                    If Not _object.ndIsEqual(dati(n)(colName), valOld, False) Then
                        If campo.Value.ContainsKey(0) Then
                            ris.Add(dati.id(n), campo.Key, campo.Value(0))
                        ElseIf campo.Value.ContainsKey(dati.id(n)) Then
                            ris.Add(dati.id(n), campo.Key, campo.Value(dati.id(n)))
                        End If
                    End If
                Next
            End If
        Next

        ' The deletion check runs only when some record is locked and the table has a "deleted"
        ' column.
        If recordE.Count > 0 AndAlso dati.lstRecord(0).Table.Columns.Contains("deleted") Then
            For n = 0 To dati.lstRecord.Count - 1
                If IsNothing(datiOld(n)) Then Continue For
                ' Reports only rows that are now deleted and whose flag changed, so rows that were
                ' already deleted pass; new rows were skipped just above.
                If dati(n)("deleted") AndAlso Not _object.ndIsEqual(dati(n)("deleted"), datiOld(n)("deleted"), False) Then
                    If recordE.ContainsKey(dati.id(n)) Then
                        ris.Add(dati.id(n), "deleted", "Record non eliminabile")
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same precedence as fnVerifica. descr is set only when False is returned and is left
    ''' unchanged otherwise.
    ''' </summary>
    Function isEditable(ByVal colName As String, ByVal id As Long, ByVal dati As clsDati, ByRef descr As String) As Boolean
        If campiB.ContainsKey(colName) Then
            If campiB(colName).ContainsKey(0) Then
                descr = campiB(colName)(0)
                Return False
            ElseIf campiB(colName).ContainsKey(id) Then
                descr = campiB(colName)(id)
                Return False
            End If
        End If
        Return True
    End Function
End Class
End Namespace
