Namespace nsDB
<Serializable()>
Public Class clsCampoErrore
    Public id As Long
    Public colName As String
    Public descr As String
    Public flgAvvertimento As Boolean

    Sub New(ByVal id As Long, ByVal colName As String, ByVal descr As String, ByVal flgAvvertimento As Boolean)
        Me.id = id
        Me.colName = colName
        Me.descr = descr
        Me.flgAvvertimento = flgAvvertimento
    End Sub

    Public Overrides Function toString() As String
        Return "Campo: " & colName & " (id: " & id & ") Errore: " & descr
    End Function
End Class
<Serializable()>
Public Class clsLstErrori
    Inherits List(Of clsCampoErrore)

    Public Overloads Sub Add(ByVal id As Long, ByVal colName As String, ByVal descr As String, Optional ByVal flgAvvertimento As Boolean = False) 'uso sub e non funzione perché puó fare il return di un oggetto esistente
        Add(New clsCampoErrore(id, colName, descr, flgAvvertimento))
    End Sub

    ''' <summary>
    ''' An error for the same id and column, ignoring case, is merged into the existing entry. For
    ''' example, "A" then "B" gives "A - B", and the entry stays a warning only if both are warnings.
    ''' </summary>
    Private Overloads Sub Add(ByVal errore As clsCampoErrore)
        Dim old As clsCampoErrore = fnFind(errore)
        If IsNothing(old) Then
            MyBase.Add(errore)
        Else
            old.descr &= " - " & errore.descr
            old.flgAvvertimento = old.flgAvvertimento AndAlso errore.flgAvvertimento
        End If
    End Sub

    Private Function fnFind(ByVal err As clsCampoErrore) As clsCampoErrore
        Return fnFind(err.id, err.colName)
    End Function

    ''' <summary>
    ''' Linear scan, so each Add costs time in proportion to the list length.
    ''' </summary>
    Private Function fnFind(ByVal id As Long, ByVal colName As String) As clsCampoErrore
        For n = 0 To Count - 1
            If Me(n).id = id AndAlso Me(n).colName.Equals(colName, StringComparison.OrdinalIgnoreCase) Then Return Me(n)
        Next
        Return Nothing
    End Function
End Class
End Namespace
