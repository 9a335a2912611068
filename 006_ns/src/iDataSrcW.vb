''' <summary>
''' Declares updating, deleting and inserting rows by index or column-value map; each returns
''' clsEsitoQry.
''' </summary>
Public Interface iDataSrcW
    Function updateValues(ByVal row As Integer, ByVal values As Dictionary(Of String, Object)) As clsEsitoQry
    Function deleteRow(ByVal row As Integer) As clsEsitoQry
    Function insertRow(ByVal values As Dictionary(Of String, Object)) As clsEsitoQry
End Interface
