' Extension methods that apply the table and field naming rules shared by the checks: whether a
' table is a parent, which parent a table belongs to, and which table or list a foreign key field
' points to.
Imports ns.nsDB
Module extension
    <Runtime.CompilerServices.Extension()>
    Public Function isUno(tab As clsSqlTab) As Boolean
        ' The search starts at index 1, so a leading underscore is ignored: _id is a parent,
        ' ordini_righe is not.
        If tab.name.IndexOf("_", 1) > -1 Then
            Return False
        Else
            Return True
        End If
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function getParentName(tab As clsSqlTab) As String
        If tab.isUno Then
            'È il name di un padre, ritorno il name
            Return tab.name
        Else
            Return tab.name.Substring(0, tab.name.IndexOf("_", 1))
        End If
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function getFkTableName(field As clsSqlTab.clsField) As String
        ' Drops the three-character prefix and anything from a double underscore on, e.g.
        ' id_clienti__fatt gives clienti; any other name throws.
        If field.name.StartsWith("id_") OrElse field.name.StartsWith("ls_") Then
            'FK punta ad un id _id@nomeTab
            'FK punta ad un id _id@nomeList
            Dim pos = field.name.IndexOf("__")
            If pos = -1 Then
                Return field.name.Substring(3)
            Else
                Return field.name.Substring(3, pos - 3)
            End If
        Else
            Throw New Exception("Il campo non è una FK")
        End If
    End Function
End Module
