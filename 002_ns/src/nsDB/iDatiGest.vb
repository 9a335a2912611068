Imports ns.nsDB

Namespace nsDB
Public Interface iDatiGest
    Function fnNewRowEx(ByVal nomeTabella As String, ByVal blnFiglio As Boolean) As DataRow
    Function fnNewId(ByVal nomeTabella As String) As Long
    Function getColInfo(ByVal nomeTabella As String, ByVal colName As String) As clsColInfo
    Function getColumnsInfo(ByVal nomeTabella As String) As Dictionary(Of String, clsColInfo)

    ''' <summary>
    ''' Per-column metadata; typeCategory is filled from the column's .NET type in clsDatiGestDT.
    ''' </summary>
    Class clsColInfo
        Public typeCategory As enTypeCategory
    End Class
End Interface
End Namespace
