''' <summary>
''' Declares a predicate type that accepts or rejects one DataRow.
''' </summary>
Public Module delegati

    Public Delegate Function delListToStringFiltro(ByVal dr As DataRow) As Boolean

End Module
