Public Module ndEnum

    ''' <summary>
    ''' Values start at 1, so a default enEsito variable (0) matches no member and signals that
    ''' no outcome was set.
    ''' </summary>
    Public Enum enEsito

        ''' <summary>
        ''' il codice è andato a buon fine
        ''' </summary>
        ok = 1

        ''' <summary>
        ''' sono presenti errori nei campi input
        ''' </summary>
        erroriNeiCampi = 2

        ''' <summary>
        ''' errore eseguendo la qry di salvataggio
        ''' </summary>
        erroreQuery = 3

    End Enum

    Public Enum enTextEncoding

        ''' <summary>
        ''' Values are spaced by 10. Code that stores the number depends on these exact values,
        ''' so keep them when adding members.
        ''' </summary>
        ASCII = 0
        UTF8 = 10
        UTF16 = 20
        Unicode = UTF16
        ''' <summary>
        ''' The 8-bit ASCII of the older nsGen functions.
        ''' </summary>
        [Default] = ASCII

    End Enum

    ''' <summary>
    ''' No explicit values, so modified = 0, added = 1 and deleted = 2. Reordering these members
    ''' changes their numbers.
    ''' </summary>
    Public Enum enCheckDiff
        modified
        added
        deleted
    End Enum

    ''' <summary>
    ''' Every value is a distinct power of two. ora (64) is the highest bit even though it is
    ''' listed before testo (16).
    ''' </summary>
    Public Enum enTypeCategory
        booleano = 1
        numeroIntero = 2
        numeroDecimale = 4
        data = 8
        ora = 64
        testo = 16
        binario = 32

    End Enum

    Public Enum enFilterType

        ''' <summary>
        ''' 0 is the default, so an unset filter type means no filter.
        ''' </summary>
        nessuno = 0

        ''' <summary>
        ''' uguale al valore indicato
        ''' </summary>
        ugualeVal = 10

        ''' <summary>
        ''' diverso dal valore indicato
        ''' </summary>
        diversoVal = 15

        ''' <summary>
        ''' contiene il valore indicato
        ''' </summary>
        contieneVal = 20

        ''' <summary>
        ''' non contiene il valore indicato
        ''' </summary>
        nonContieneVal = 25

        ''' <summary>
        ''' Each negated pair sits next to its positive form: 10/15, 20/25, 40/41 and 50/51.
        ''' </summary>
        iniziaPer = 30

        ''' <summary>
        ''' il testo è contenuto all'interno della lista
        ''' </summary>
        inList = 40

        ''' <summary>
        ''' il testo non è contenuto all'interno della lista
        ''' </summary>
        notInList = 41

        ''' <summary>
        ''' il valore è null
        ''' </summary>
        isNull = 50

        ''' <summary>
        ''' il valore non è null
        ''' </summary>
        notIsNull = 51


        ''' <summary>
        ''' maggiore del valore indicato
        ''' </summary>
        maggioreVal = 60

        ''' <summary>
        ''' maggiore o uguale al valore indicato
        ''' </summary>
        maggioreUgualeVal = 70

        ''' <summary>
        ''' minore del valore indicato
        ''' </summary>
        minoreVal = 80

        ''' <summary>
        ''' minore o uguale al valore indicato
        ''' </summary>
        minoreUgualeVal = 90

        ''' <summary>
        ''' The same types under the names that clsFilter, clsFilterGest and the forms use.
        ''' </summary>
        _0_niente = nessuno
        _10_uguale = ugualeVal
        _15_diverso = diversoVal
        _20_contiene = contieneVal
        _25_nonContiene = nonContieneVal
        _30_iniziaCon = iniziaPer
        _40_in = inList
        _41_nonIn = notInList
        _50_isNull = isNull
        _51_isNotNull = notIsNull
        _60_maggiore = maggioreVal
        _70_maggioreUguale = maggioreUgualeVal
        _80_minore = minoreVal
        _90_minoreUguale = minoreUgualeVal
        nessunFiltro = nessuno
        uguale = ugualeVal
        equal = ugualeVal
        diverso = diversoVal
        Contiene = contieneVal
        nonContiene = nonContieneVal
        Inizia = iniziaPer
        maggiore = maggioreVal
        maggioreUguale = maggioreUgualeVal
        minore = minoreVal
        minoreUguale = minoreUgualeVal

    End Enum

    Public Enum enFilterCategory

        ''' <summary>
        ''' Higher values carry more information: a column only, then a value, then a value with
        ''' a type category.
        ''' </summary>
        nessuno = 0

        ''' <summary>
        ''' filtro che indica solo il nome della colona (usato ad es. x il salvataggio)
        ''' </summary>
        col = 10

        ''' <summary>
        ''' filtro che indica la colonna ed il suo valore indicando 
        ''' il tipo di operazione che verrà fatta (maggiore,minore,uguale,...)
        ''' </summary>
        colVal = 20

        ''' <summary>
        ''' filtro che indica la colonna il suo valore indicando 
        ''' il tipo di operazione che verrà fatta (maggiore,minore,uguale,...) 
        ''' e la categoria di tipo da controllare(numerico, stringa, data..)
        ''' </summary>
        colValTipo = 30

        nessunFiltro = nessuno
        ''' <summary>
        ''' filtro su un testo o un numero (categoria dei tipi di clsFilterGest)
        ''' </summary>
        testoNumero = 40
    End Enum

End Module
