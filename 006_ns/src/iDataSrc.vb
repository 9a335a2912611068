Imports System.Data.SqlClient
''' <summary>
''' inmplementato in ndGrid che lega i dati con una datatable
''' o in ndGridNoDB per la gestione di dati non presenti a db
''' </summary>
Public Interface iDataSrc
    Inherits iDataSyncr, iDataAggr

    ''' <summary>
    ''' informazioni sulle colonne
    ''' </summary>
    ReadOnly Property lstColInfo() As Dictionary(Of String, nsDB.iDatiGest.clsColInfo)

    ''' <summary>
    ''' indica se devo ignorare il top perchè in alcune griglie 
    ''' (ad es. in grid e grid no db) il recordset visualizzato non dipende 
    ''' sempre dal risultato della fnSelect ma ad es. dal risulato di fnSelect filtrato 
    ''' è stato fatto por ignorare la proprietà sql.top
    ''' </summary>
    Property ignoreTop() As Boolean

    ''' <summary>
    ''' indica il valore di un cambo in un ben preciso indice
    ''' </summary>
    ''' <param name="row">indice</param>
    ''' <param name="colName">
    ''' nome nella colonna
    ''' </param>
    Function getValue(ByVal row As Integer, ByVal colName As String) As Object

    ''' <summary>
    ''' lista dei vlaori distinti di una colonna
    ''' </summary>
    ''' <typeparam name="T">tipo della lista</typeparam>
    ''' <param name="colName">colonna da inidicare</param>
    Function getDistinctValues(Of T)(ByVal colName As String, _
                                     ByVal filtro As delDataSourceFiltro) As HashSet(Of T)


    ''' <summary>
    '''tipo del delegato del filtro
    ''' </summary>
    Delegate Function delDataSourceFiltro(ByVal row As Object) As Boolean

    ''' <summary>
    ''' dato un id mi restituisce l'indice
    ''' </summary>
    ''' <param name="id">id della riga</param>
    Function getRowIndex(ByVal id As Long) As Integer

    ''' <summary>
    ''' numero di righe della datasrc
    ''' </summary>
    Function getNumRows() As Integer

    ''' <returns>-1 se non è presente il top,
    ''' altrimenti il numero di record in cui c'è il top</returns>
    ReadOnly Property topN() As Integer

    ''' <summary>
    ''' permette di refreshare la src
    ''' </summary>
    Sub refresh()

    ''' <summary>
    ''' setto il filtro 
    ''' </summary>
    ''' <param name="filter">filtro</param>
    Sub setFilter(ByVal source As Object, ByVal filter As iFilter)

    ''' <summary>
    ''' inidca l'ordinamento
    ''' </summary>
    Sub setOrderBy(ByVal lstOrderBy As List(Of KeyValuePair(Of String, Boolean)))

    ''' <summary>
    ''' refesh datasource
    ''' </summary>
    Event evRefreshEnd(sender As Object,
                       e As clsEsitoQry)

    ''' <summary>
    ''' evento passato da ndCoreClass per la gestione delle notifiche
    ''' </summary>
    Event evDataSync(sender As Object,
                       e As clsDataSyncEventArgs)


End Interface
