' add returns the interface, so column-value calls can be chained before fnEsegui takes the key.
Namespace nsDB
	Public Interface IRowUpsert(Of colKeyType)
		Function add(col As String, value As Object) As IRowUpsert(Of colKeyType)
		Sub fnEsegui(id As colKeyType)
	End Interface
End Namespace
