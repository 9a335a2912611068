' Routes the per-table custom hooks for deleting, reading and saving records to classes that are
' created by reflection from a separate custom library. It also defines the parameter, result and
' enum types that those hooks exchange. The first time elimina or infoTabella meets a table, the
' hook for that parent table and the hooks for its child tables are created together. They are
' then cached in two dictionaries for the life of the instance. Each dispatching method calls the
' parent hook first, then the hook of every child data set in dati.lstTabelleMolti. The salva, *2
' and *After methods only look up the cache, so one of the registering methods must have run for
' that table first.
Option Strict On
Option Explicit On

Imports ns.nsDB
Imports ns.ndGen
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports ns

Public Class clsFunzioniCustom
	Implements iOpCustomTabUno

#Region "variabili e costruttore"
	''' <summary>
	''' Hooks for parent tables, keyed by table name with a case-insensitive comparer; only aggiungi
	''' fills it.
	''' </summary>
	Dim lstFCUno As New Generic.Dictionary(Of String, iOpCustomTabUno)(New clsCaseInsensitiveEqualityComparer)
	''' <summary>
	''' Hooks for child tables; a child reached from several parents is created once and then
	''' shared.
	''' </summary>
	Dim lstFCMolti As New Generic.Dictionary(Of String, iOpCustomTabMolti)(New clsCaseInsensitiveEqualityComparer)

#End Region

#Region "Funzioni private"
	''' <summary>
	''' Creates the parent hook and one hook for each child table that db lists for that parent.
	''' Dictionary.Add throws on a repeated key, so callers check lstFCUno first, and children that
	''' are already present are skipped.
	''' </summary>
	Private Sub aggiungi(ByVal nomeTabellaUno As String)
		Dim f As iOpCustomTabUno = CType(createObject(nomeTabellaUno), iOpCustomTabUno)
		lstFCUno.Add(nomeTabellaUno, f)
		For Each nomeTabellaMolti As String In db(nomeTabellaUno).lstTabFigli.Keys
			If Not lstFCMolti.ContainsKey(nomeTabellaMolti) Then
				lstFCMolti.Add(nomeTabellaMolti, CType(createObject(nomeTabellaMolti), iOpCustomTabMolti))
			End If
		Next

	End Sub

	''' <summary>
	''' Builds the hook instance for a table. When _asmCustom is set, the type name is that
	''' assembly's name plus .cls plus the table name, matched ignoring case, and a Nothing result
	''' becomes a TypeLoadException. Otherwise FP.cls&lt;table&gt; is loaded from FP.dll, found in
	''' the application folder or, when running under a web request, in the site's bin folder. Any
	''' failure is rethrown as one generic exception that names the table.
	''' </summary>
	<MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)> _
	Private Function createObject(ByVal nomeTabella As String) As Object
		Dim nomeClasse As String = "FP.cls" & nomeTabella

		Try
			If Not IsNothing(_asmCustom) Then
				Dim o As Object = _asmCustom.CreateInstance(_asmCustom.GetName.Name & ".cls" & nomeTabella, True)
				If IsNothing(o) Then Throw New TypeLoadException(nomeClasse)
				Return o
			End If
			Dim percorso As String = ""
			If IsNothing(System.Web.HttpContext.Current) Then
				percorso = My.Application.Info.DirectoryPath
			Else
				percorso = System.Web.HttpContext.Current.Server.MapPath("~/")
				percorso = System.IO.Path.Combine(percorso, "bin")
			End If

			percorso = System.IO.Path.Combine(percorso, "FP.dll")

			Return AppDomain.CurrentDomain.CreateInstanceFromAndUnwrap(percorso, nomeClasse, True, System.Reflection.BindingFlags.Default, Nothing, Nothing, Nothing, Nothing, Nothing)
		Catch ex As Exception
			Throw New Exception("Creazione classe personalizzata non riuscita (tabella " & nomeTabella & " in libreria FP)")
		End Try

	End Function
#End Region


	''' <summary>
	''' Arguments for infoTabella hooks: the operation kind, the save flag and the default flag, on
	''' top of the shared transaction, data and parameters.
	''' </summary>
	Public Class clsInfoTabellaPar
		Inherits clsCustomPar
		Public tipoOperazione As enTipoOperazione
		Public blnSalva As Boolean
		Public setDefault As Boolean

		''' <summary>
		''' setDefault is passed ByRef but only copied into the field, so later changes to the field
		''' do not reach the caller's variable.
		''' </summary>
		Public Sub New(ByVal t As SqlClient.SqlTransaction, ByVal lstPar As Generic.Dictionary(Of String, Object), ByVal ticket As clsTicket, ByVal tipoOperazione As enTipoOperazione, ByVal blnSalva As Boolean, ByVal dati As clsDati, ByVal datiOld As clsDati, ByRef setDefault As Boolean)
			MyBase.New(t, dati, datiOld, lstPar, ticket)
			Me.tipoOperazione = tipoOperazione
			Me.blnSalva = blnSalva
			Me.setDefault = setDefault
		End Sub
	End Class
	Public Class clsSalvaPar
		Inherits clsCustomPar

		Public blnNuovo As Boolean

		Public Sub New(ByVal t As SqlClient.SqlTransaction, ByVal lstPar As Generic.Dictionary(Of String, Object), ByVal ticket As clsTicket, ByVal blnNuovo As Boolean, ByVal dati As clsDati, ByVal datiOld As clsDati)
			MyBase.New(t, dati, datiOld, lstPar, ticket)
			Me.blnNuovo = blnNuovo
		End Sub
	End Class
	Public Class clsEliminaPar
		Inherits clsCustomPar
		Public blnSalvaUno As Boolean

		Public Sub New(ByVal t As System.Data.SqlClient.SqlTransaction, ByVal lstPar As Generic.Dictionary(Of String, Object), ByVal ticket As clsTicket, ByVal blnSalvaUno As Boolean, ByVal dati As clsDati, ByVal datiOld As clsDati)
			MyBase.New(t, dati, datiOld, lstPar, ticket)
			Me.blnSalvaUno = blnSalvaUno
		End Sub

	End Class
	''' <summary>
	''' Arguments shared by every hook: the transaction, the current and previous data, free-form
	''' parameters and the ticket.
	''' </summary>
	Public Class clsCustomPar
		Public t As SqlClient.SqlTransaction
		Private _lstPar As Generic.Dictionary(Of String, Object)
		Public ticket As clsTicket
		Public dati As clsDati
		Public datiOld As clsDati

		Public Sub New(ByVal t As SqlClient.SqlTransaction, ByVal dati As clsDati, ByVal datiold As clsDati, ByVal lstPar As Generic.Dictionary(Of String, Object), ByVal ticket As clsTicket)
			Me.t = t
			Me.dati = dati
			Me.datiOld = datiold
			' A Nothing dictionary is replaced with an empty case-insensitive one, so hooks can
			' read and write parameters without null checks.
			If lstPar Is Nothing Then
				Me._lstPar = New Generic.Dictionary(Of String, Object)(New clsCaseInsensitiveEqualityComparer)
			Else
				Me._lstPar = lstPar
			End If
			Me.ticket = ticket
		End Sub

		Public Property lstPar() As Generic.Dictionary(Of String, Object)
			Get
				' A dictionary created here, after lstPar was set to Nothing, uses the default
				' case-sensitive comparer.
				If IsNothing(_lstPar) Then
					_lstPar = New Generic.Dictionary(Of String, Object)
				End If
				Return _lstPar
			End Get
			Set(ByVal Value As Generic.Dictionary(Of String, Object))
				_lstPar = Value
			End Set
		End Property

		''' <summary>
		''' Derived from the transaction, so t must not be Nothing when this is read.
		''' </summary>
		Public ReadOnly Property cn() As SqlClient.SqlConnection
			Get
				Return t.Connection
			End Get
		End Property

	End Class

	''' <summary>
	''' Result of a delete; hooks can set the outcome, add errors keyed by a Long, and set a
	''' message.
	''' </summary>
	<Serializable()> _
	Public Class clsEliminaRis
		Public esitoElimina As enEsitoElimina
		Private _lstPar As New Generic.Dictionary(Of String, Object)
		Public lstErrori As New Generic.Dictionary(Of Long, String)
		Public msg As String

		Public Property lstPar() As Generic.Dictionary(Of String, Object)
			Get
				If IsNothing(_lstPar) Then
					_lstPar = New Generic.Dictionary(Of String, Object)
				End If
				Return _lstPar
			End Get
			Set(ByVal Value As Generic.Dictionary(Of String, Object))
				_lstPar = Value
			End Set
		End Property

	End Class

	<Serializable()> _
	Public Class clsInfoTabellaRis
		Inherits clsDatiInfo
		Private _lstPar As Generic.Dictionary(Of String, Object)

		Public Sub New(ByVal lstPar As Generic.Dictionary(Of String, Object))
			Me.lstPar = lstPar
		End Sub
		Public Property lstPar() As Generic.Dictionary(Of String, Object)
			Get
				If IsNothing(_lstPar) Then
					_lstPar = New Generic.Dictionary(Of String, Object)
				End If
				Return _lstPar
			End Get
			Set(ByVal Value As Generic.Dictionary(Of String, Object))
				_lstPar = Value
			End Set
		End Property

	End Class

	<Serializable()> _
	Public Class clsSalvaRis
		Public esitoSalvataggio As clsRemObjectB.enEsitoSalvataggio
		Private _lstPar As Generic.Dictionary(Of String, Object)
		Public lstCampiErrori As New clsLstErrori
        Public blnSalvaInDB As Boolean = True

		Public Property lstPar() As Generic.Dictionary(Of String, Object)
			Get
				If IsNothing(_lstPar) Then
					_lstPar = New Generic.Dictionary(Of String, Object)
				End If
				Return _lstPar
			End Get
			Set(ByVal Value As Generic.Dictionary(Of String, Object))
				_lstPar = Value
			End Set
		End Property

	End Class
	Public Enum enEsitoElimina
		nonDefinito = 0
		eliminato = 1
		erroreRecordCollegati = 3
		erroreQuery = 6
		''' <summary>
		''' eseguita has the same value as eliminato (1), so the two names compare equal.
		''' </summary>
		eseguita = eliminato
	End Enum

	Public Enum enTipoRecord
		esistente
		nuovo
		nuovoDuplicato
	End Enum
	Public Enum enTipoOperazione
		modifica
		nuovo
		duplica
		''' <summary>
		''' The same operations under the names that the reads and the table hooks use: a record read
		''' for editing (view; Add for the hooks) and a copy (Edit).
		''' </summary>
		view = modifica
		Add = modifica
		Edit = duplica
	End Enum

#Region "Elimina"
	''' <summary>
	''' Registers the table on first use, then calls the parent hook and each child hook with True
	''' as the last argument; eliminaMolti passes False for a child that is deleted on its own.
	''' </summary>
	Public Sub elimina(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As clsDati) Implements iOpCustomTabUno.elimina
		Dim nomeTab As String = dati.nomeTabella

		If Not lstFCUno.ContainsKey(nomeTab) Then
			aggiungi(nomeTab)
		End If

		lstFCUno(nomeTab).elimina(par, ris, dati)
		For Each datiMolti As clsDati In dati.lstTabelleMolti.Values
			lstFCMolti(datiMolti.nomeTabella).elimina(par, ris, datiMolti, True)
		Next

	End Sub
	''' <summary>
	''' Calls only the child hook. That hook must already be cached by an earlier registration of
	''' its parent, otherwise the lookup throws KeyNotFoundException.
	''' </summary>
	Public Sub eliminaMolti(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal datiMolti As clsDati)
		Dim nomeTab As String = datiMolti.nomeTabella

		lstFCMolti(nomeTab).elimina(par, ris, datiMolti, False)
	End Sub
#End Region


	''' <summary>
	''' Looks up the cached hook without registering, so elimina must already have run for this
	''' table on this instance.
	''' </summary>
	Public Sub elimina2(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As clsDati) Implements iOpCustomTabUno.elimina2
		lstFCUno(dati.nomeTabella).elimina2(par, ris, dati)
	End Sub

	Public Sub eliminaAfter(ByVal par As clsEliminaPar, ByVal ris As clsEliminaRis, ByVal dati As clsDati) Implements iOpCustomTabUno.eliminaAfter
		lstFCUno(dati.nomeTabella).eliminaAfter(par, ris, dati)
	End Sub

#Region "infoTabella"
    ''' <summary>
    ''' Follows the same order as elimina: register if needed, call the parent hook, then make one
    ''' call per child data set, all sharing par and ris.
    ''' </summary>
    Public Sub infoTabella(ByVal par As clsInfoTabellaPar, ByVal ris As clsInfoTabellaRis, ByVal dati As clsDati) Implements iOpCustomTabUno.infoTabella
        Dim nomeTab As String = dati.nomeTabella

        If Not lstFCUno.ContainsKey(nomeTab) Then
            aggiungi(nomeTab)
        End If

        lstFCUno(nomeTab).infoTabella(par, ris, dati)
        For Each datiMolti As clsDati In dati.lstTabelleMolti.Values
            lstFCMolti(datiMolti.nomeTabella).infoTabella(par, ris, datiMolti)
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Does not register the table; infoTabella or elimina must already have cached the hooks, or
    ''' the lookup throws KeyNotFoundException.
    ''' </summary>
    Public Sub salva(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As clsDati) Implements iOpCustomTabUno.salva
        Dim nomeTab As String = dati.nomeTabella
        lstFCUno(nomeTab).salva(par, ris, dati)

        For Each datiMolti As clsDati In dati.lstTabelleMolti.Values
            lstFCMolti(datiMolti.nomeTabella).salva(par, ris, datiMolti)
        Next
    End Sub


    ''' <summary>
    ''' Only the parent hook runs here, not the child hooks.
    ''' </summary>
    Public Sub salva2(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As clsDati) Implements iOpCustomTabUno.salva2
        lstFCUno(dati.nomeTabella).salva2(par, ris, dati)
    End Sub

    Public Sub salvaAfter(ByVal par As clsSalvaPar, ByVal ris As clsSalvaRis, ByVal dati As clsDati) Implements iOpCustomTabUno.salvaAfter
        lstFCUno(dati.nomeTabella).salvaAfter(par, ris, dati)
    End Sub
End Class
