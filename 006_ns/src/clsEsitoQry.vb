''' <summary>
''' The outcome of a data source's query or write (iDataSrc, iDataSrcW), and the notice of a change
''' that a data source syncs (iDataSrc.evDataSync). Nothing implements those interfaces yet.
''' </summary>
Public Class clsEsitoQry
End Class

Public Class clsDataSyncEventArgs
    Inherits EventArgs
End Class
