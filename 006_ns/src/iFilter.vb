''' <summary>
''' Common contract for leaf, And and Or filters, so they can be nested to any depth.
''' </summary>
Public Interface iFilter

    Function ndToDT() As String

    ''' <summary>
    ''' nPar is read and advanced by reference.
    ''' </summary>
    Function ndToSQL(ByRef nPar As Integer) As clsSqlFilter

    ''' <summary>
    ''' se è una clsFilter ritorna se stessa 
    ''' se è una And o una Or ritorna la lista dei filtri 
    ''' </summary>
    Function ndLstFilter() As List(Of clsFilter)
    ''' <summary> vedi la altra funzione ndLstFilter() 
    '''   serve per la ricorsione
    ''' </summary>
    Function ndLstFilter(ByVal lst As List(Of clsFilter)) As List(Of clsFilter)

    ''' <summary>
    ''' SQL text plus the parameters it references. Both must go onto the same command.
    ''' </summary>
    Class clsSqlFilter
        Public ndStrSql As String = ""
        Public ndParameters As New List(Of Data.SqlClient.SqlParameter)
    End Class

End Interface
