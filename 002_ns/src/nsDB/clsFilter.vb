Imports ndEnum
Namespace nsDB
''' <summary>
''' Lookup table of filter-type descriptors that can be searched by enFilterType or by symbol; each
''' instance builds its own table the first time one of the lookup methods reads it.
''' </summary>
Public Class clsFilterGest
   ''' <summary>
   ''' Builds the table only once per instance and caches it in myLstFilterType. Dictionary.Add
   ''' throws on a repeated key, so each enFilterType value can be registered only once. All ten
   ''' symbols below differ from one another, so a symbol lookup can match at most one entry.
   ''' </summary>
   Private ReadOnly Property lstFilterType() As dictionary(Of enFilterType, clsFilterType)
      Get
         If IsNothing(myLstFilterType) Then
            myLstFilterType = New dictionary(Of enFilterType, clsFilterType)
            Dim p As clsFilterType
            p = New clsFilterType(enFilterType.Contiene, "C", enFilterCategory.testoNumero, "Contiene", "Contiene")
            myLstFilterType.Add(p.type, p)
            p = New clsFilterType(enFilterType.nonContiene, "non C", enFilterCategory.testoNumero, "Non contiene", "Non contiene")
            myLstFilterType.Add(p.type, p)
            p = New clsFilterType(enFilterType.nessunFiltro, "", enFilterCategory.nessunFiltro, "Nessun Filtro", "Nessun Filtro")
            myLstFilterType.Add(p.type, p)
            p = New clsFilterType(enFilterType.uguale, "=", enFilterCategory.testoNumero, "Uguale", "Uguale a")
            myLstFilterType.Add(p.type, p)
            p = New clsFilterType(enFilterType.diverso, "<>", enFilterCategory.testoNumero, "Diverso", "Diverso da")
            myLstFilterType.Add(p.type, p)
            p = New clsFilterType(enFilterType.Inizia, "I", enFilterCategory.testoNumero, "Inizia", "Inizia per")
            myLstFilterType.Add(p.type, p)
            p = New clsFilterType(enFilterType.maggiore, ">", enFilterCategory.testoNumero, "Maggiore", "Maggiore a")
            myLstFilterType.Add(p.type, p)
            p = New clsFilterType(enFilterType.maggioreUguale, ">=", enFilterCategory.testoNumero, "Maggiore uguale", "Maggiore o uguale a")
            myLstFilterType.Add(p.type, p)
            p = New clsFilterType(enFilterType.minore, "<", enFilterCategory.testoNumero, "Minore", "Minore a")
            myLstFilterType.Add(p.type, p)
            p = New clsFilterType(enFilterType.minoreUguale, "<=", enFilterCategory.testoNumero, "Minore uguale", "Minore o uguale a")
            myLstFilterType.Add(p.type, p)
         End If
         Return myLstFilterType
      End Get
   End Property
   Private myLstFilterType As dictionary(Of enFilterType, clsFilterType)

   ''' <summary>
   ''' The dictionary indexer throws KeyNotFoundException for a type that has no entry here.
   ''' </summary>
   Public Function getInfo(ByVal type As enFilterType) As clsFilterType
      Return Me.lstFilterType(type)
   End Function
   ''' <summary>
   ''' Scans the values and returns the first entry whose symbol equals the argument. If no entry
   ''' matches, it throws instead of returning Nothing.
   ''' </summary>
   Public Function getInfo(ByVal symbol As String) As clsFilterType
      For Each f As clsFilterType In Me.lstFilterType.Values
         If f.symbol = symbol Then
            Return f
         End If
      Next
      Throw New Exception("Simbolo " & symbol & " non trovato nella lista dei filtri")
   End Function
   ''' <summary>
   ''' Maps each requested type to its symbol and keeps the input order: {uguale, maggiore} gives
   ''' {"=", "&gt;"}. An empty list gives a zero-length array, because arr(-1) declares no elements.
   ''' Here the bare name lstFilterType means the parameter, so Me. is needed to reach the cached
   ''' table.
   ''' </summary>
   Public Function getLstSymbol(ByVal lstFilterType As List(Of enFilterType)) As String()
      Dim arr(lstFilterType.Count - 1) As String
      For i As Integer = 0 To lstFilterType.Count - 1
         arr(i) = Me.lstFilterType(lstFilterType(i)).symbol
      Next
      Return arr
   End Function
End Class

''' <summary>
''' Data holder for one filter kind: its enum key, the symbol used for symbol lookup, its category,
''' and a short and a long label.
''' </summary>
Public Class clsFilterType
   Public type As enFilterType
   Public symbol As String
   Public category As enFilterCategory
   Public shortDescr As String
   Public longDescr As String

   Sub New(ByVal type As enFilterType, ByVal symbol As String, ByVal category As enFilterCategory, ByVal shortDescr As String, ByVal longDescr As String)
      Me.type = type
      Me.symbol = symbol
      Me.category = category
      Me.shortDescr = shortDescr
      Me.longDescr = longDescr
   End Sub
End Class
End Namespace
