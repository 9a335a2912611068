Imports System.Data.SqlClient

''' <summary>
''' interfaccia che svuoto useremo per
''' gestire l'interscabiablità
''' </summary>
Public Interface iDataSyncr

    ''' <summary>
    ''' evento passato da ndCoreClass per la gestione delle notifiche
    ''' </summary>
    Sub fnDataSync(ByVal type As enDataSyncType, ByVal id As Long)

    ''' <summary>
    ''' evento passato da ndCoreClass per la gestione delle notifiche
    ''' </summary>
    Sub fnDataSync(ByVal type As enDataSyncType, ByVal lstId As List(Of Long))
End Interface
