' Server-side database access that reserves blocks of record ids through the fnNewId stored
' procedure and copies a record, with its child rows, inside a caller's transaction.
' fnNewId(range) serializes reservations on this instance, commits each one on its own connection,
' and rejects blocks that go past idMaxUsable in table _id. clsCopyRecord first collects the
' tables, foreign keys, expressions and parameters. fnExecute then maps every old id to a newly
' reserved one in the global temporary table ##T and issues one batch of insert-selects that
' rewrites ids through that map.
Option Strict On
Option Explicit On


Imports ns
Imports ns.ndGen

Imports System.Data.SqlClient

Public Class clsSqlDb_Server
    Inherits clsSqlDb_Tecnologia

#Region "New"
    ''' <summary>
    ''' Serializes the id reservations made through this instance; other instances and processes
    ''' rely on the serializable transaction instead.
    ''' </summary>
    Private _lockNewId As New Object

    Public Sub New(ByVal istanza As String, ByVal database As String, ByVal user As String, ByVal pwd As String, ByVal minPoolSize As Integer, ByVal maxPoolSize As Integer)
        MyBase.New(istanza, database, user, pwd, minPoolSize, maxPoolSize)

    End Sub
    Public Sub initialize()
    End Sub
#End Region

#Region "NewId"
    ''' <summary>
    ''' Ignores the table name, since ids come from one shared sequence.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Overrides Function fnNewId(ByVal nomeTabella As String) As Long
        Return fnNewId()
    End Function

    Public Overloads Function fnNewId() As Long
        Return fnNewId(1)
    End Function
    ''' <summary>
    ''' Returns the first of range consecutive ids. For range 5 and a result of 100, the caller owns
    ''' ids 100 to 104, and 104 is checked against idMaxUsable. The check runs after the commit, so
    ''' ids beyond the limit stay consumed when the exception is thrown.
    ''' </summary>
    Public Overloads Function fnNewId(ByVal range As Integer) As Long
        Dim ris As Long = -1
        SyncLock _lockNewId
			Using cn As SqlConnection = fnOpenCn()
				Dim t = cn.BeginTransaction(IsolationLevel.Serializable)
				Dim cmd As New SqlCommand("fnNewId", cn, t)
				cmd.Parameters.Add("@range", SqlDbType.Int).Value = range
				cmd.Parameters.Add("@ris", SqlDbType.BigInt)
				cmd.Parameters("@ris").Direction = ParameterDirection.Output
				cmd.CommandType = CommandType.StoredProcedure
				fnExeNonQuery(cmd)
				t.Commit()
				ris = DirectCast(cmd.Parameters("@ris").Value, Long)
			End Using
			verificaMaxIdUsable(ris + range - 1)
			Return ris
        End SyncLock
    End Function
#End Region

#Region "fnNewRecordEx"
    ''' <summary>
    ''' Passes a single newly reserved id to the other overload.
    ''' </summary>
    Public Overloads Function fnNewRecordEx(ByVal nomeTabella As String) As nsDB.clsDati
        Return fnNewRecordEx(nomeTabella, fnNewId())
    End Function
#End Region

#Region "fnCopyRecord"
	Public Function fnCopyRecord(ByVal nomeTabella As String) As clsCopyRecord
		Return New clsCopyRecord(Me, nomeTabella)
	End Function
#End Region

#Region "verificaMaxIdUsable"
    Private Sub verificaMaxIdUsable(ByVal maxId As Long)
        ' A missing idMaxUsable value is treated as Long.MaxValue, so no limit applies.
        Dim idMaxUsable As Long = CLng(_object.nvl(fnExeScalar("Select idMaxUsable from _id"), Long.MaxValue))

        If maxId > idMaxUsable Then
            Throw New Exception("Id maggiore del massimo id utilizzabile (idMaxUsable in tabella _id)")
        End If
    End Sub
#End Region

	Public Class clsCopyRecord
		''' <summary>
		''' Gives each id column, and each foreign key into the copied tables, a number n. That
		''' number becomes the alias Tn of a join on ##T that maps the old id to the new one.
		''' </summary>
		Private lstTranscodifiche As New Generic.Dictionary(Of clsFieldKey, Integer)
		Private lstTab As New Generic.List(Of clsSqlTab_Tecnologia)
		Private _db As clsSqlDb_Server
		Private lstExpression As New Generic.Dictionary(Of clsFieldKey, String)
		Private lstParameter As New Generic.Dictionary(Of String, SqlClient.SqlParameter)(New clsCaseInsensitiveEqualityComparer)

		''' <summary>
		''' Lists the root table first, then its child tables. Numbering follows this order: the
		''' root id gets 1, then come the root's foreign keys into the set, then each child's id and
		''' foreign keys. A table listed twice would make Add throw.
		''' </summary>
		Public Sub New(ByVal db As clsSqlDb_Server, ByVal nomeTabella As String)
			_db = db
			lstTab.Add(db(nomeTabella))
			lstTab.AddRange(db(nomeTabella).lstTabFigli.Values)

			For Each t As clsSqlTab_Tecnologia In lstTab
				lstTranscodifiche.Add(New clsFieldKey(t.name, "id"), lstTranscodifiche.Count + 1)
				For Each f As KeyValuePair(Of String, clsSqlTab_Tecnologia) In t.lstFK
					If lstTab.Contains(f.Value) Then
						lstTranscodifiche.Add(New clsFieldKey(t.name, f.Key), lstTranscodifiche.Count + 1)
					End If
				Next
			Next

		End Sub

		Public Sub fnAddExpression(ByVal tableName As String, ByVal colName As String, ByVal expression As String)
			lstExpression.Add(New clsFieldKey(tableName, colName), expression)
		End Sub

		''' <summary>
		''' The parameter replaces the column with the same name, minus the @, in every copied table
		''' that has that column.
		''' </summary>
		Public Sub fnAddParameter(ByVal parameterName As String, ByVal value As Object)
			lstParameter.Add(parameterName, New System.Data.SqlClient.SqlParameter(parameterName, value))
		End Sub

		''' <summary>
		''' Removing an entry means that column is copied with its old value, unless a parameter or
		''' expression covers it.
		''' </summary>
		Public Sub fnRemoveTrancodificaFK(ByVal tableName As String, ByVal colName As String)
			lstTranscodifiche.Remove(New clsFieldKey(tableName, colName))
		End Sub

		Public Sub fnExecute(ByVal t As SqlClient.SqlTransaction, ByVal idRecord As Long)
			Dim cmd As New SqlClient.SqlCommand("", t.Connection, t)

			' ##T is dropped if it exists, and the SqlException raised when it does not exist is
			' ignored; the table is then recreated with oldId as its key.
			Try
				cmd.CommandText = "DROP TABLE ##T"
				db.fnExeNonQuery(cmd)
			Catch ex As SqlException

			End Try

			cmd.CommandText = "CREATE TABLE ##T (oldId [bigint] NOT NULL, newId [bigint] NOT NULL,CONSTRAINT [PK_##T] PRIMARY KEY CLUSTERED (oldId ASC))"
			db.fnExeNonQuery(cmd)

			Dim qry As New System.Text.StringBuilder(1000)
			Dim idNuovoRecord As Long
			Dim n As Integer

			' Numbers the root row and every child row whose id_Padre equals idRecord from 1 to n,
			' ordered by id; UNION drops repeated ids.
			qry.Append("Insert Into ##T Select id, row_number() over (order by id) From (")
			qry.Append("Select id from " & lstTab(0).name & " where id=" & idRecord)

			For i As Integer = 1 To lstTab.Count - 1
				qry.Append(" UNION Select id from " & lstTab(i).name & " where id_Padre=" & idRecord)
			Next
			qry.Append(") T")

			cmd = New SqlClient.SqlCommand(qry.ToString, t.Connection, t)
			n = db.fnExeNonQuery(cmd)

			' These ids are reserved on their own committed connection, so they stay used even if
			' t rolls back; ten more than needed are taken.
			idNuovoRecord = db.fnNewId(n + 10)

			' Shifts the row numbers onto the reserved block: with a first id of 500 and three
			' rows, the new ids become 500, 501 and 502.
			cmd.CommandText = "Update ##T Set newId=newId+" & (idNuovoRecord - 1)
			db.fnExeNonQuery(cmd)

			qry = New System.Text.StringBuilder(1000)
			fnInsert(qry, lstTab(0), "T.id=" & idRecord)

			For i As Integer = 1 To lstTab.Count - 1
				fnInsert(qry, lstTab(i), "T.id_Padre=" & idRecord)
			Next

			cmd = New SqlClient.SqlCommand(qry.ToString, t.Connection, t)
			For Each p As SqlClient.SqlParameter In lstParameter.Values
				' Each parameter is cloned because a SqlParameter can belong to only one command's
				' collection, which lets fnExecute run again.
				cmd.Parameters.Add(CType(CType(p, ICloneable).Clone(), SqlClient.SqlParameter))
			Next
			db.fnExeNonQuery(cmd)

		End Sub

		''' <summary>
		''' Appends one insert-select for tab. For each column it uses, in this order, a matching @
		''' parameter, a registered expression, or the column's mapped new id. When IsNull finds no
		''' mapping because the value points outside the copied rows, the old value is kept. Any
		''' other column is copied as it stands.
		''' </summary>
		Private Sub fnInsert(ByVal qry As System.Text.StringBuilder, ByVal tab As clsSqlTab_Tecnologia, ByVal where As String)
			qry.Append("Insert Into ")
			qry.Append(tab.name)
			qry.Append(" (")

			Dim primo As Boolean = True
			For Each c As String In tab.lstCampi.Keys
				If primo Then
					primo = False
				Else
					qry.Append(",")
				End If
				qry.Append(c)
			Next
			qry.Append(") select ")

			primo = True
			For Each c As String In tab.lstCampi.Keys
				If primo Then
					primo = False
				Else
					qry.Append(",")
				End If
				If lstParameter.ContainsKey("@" & c) Then
					qry.Append("@")
					qry.Append(c)
				ElseIf lstExpression.ContainsKey(New clsFieldKey(tab.name, c)) Then
					qry.Append(lstExpression(New clsFieldKey(tab.name, c)))
				ElseIf lstTranscodifiche.ContainsKey(New clsFieldKey(tab.name, c)) Then
					Dim aliasJoin As String = "T" & lstTranscodifiche(New clsFieldKey(tab.name, c)) & ".newId"
					qry.Append("IsNull(")
					qry.Append(aliasJoin)
					qry.Append(",T.")
					qry.Append(c)
					qry.Append(")")
				Else
					qry.Append("T.")
					qry.Append(c)
				End If
			Next
			qry.Append(" from ")
			qry.Append(tab.name)
			qry.Append(" T ")

			' Adds one left join per mapped column of this table. For example, if a child's
			' id_Padre is numbered 3, it becomes IsNull(T3.newId, T.id_Padre), which is the new
			' root id.
			For Each kvp As KeyValuePair(Of clsFieldKey, Integer) In lstTranscodifiche
				If kvp.Key.tabName.Equals(tab.name, StringComparison.OrdinalIgnoreCase) Then
					Dim aliasJoin As String = "T" & kvp.Value
					qry.Append(" left join ")
					qry.Append("##T " & aliasJoin & " on " & aliasJoin & ".oldId=T." & kvp.Key.colName)
				End If
			Next

			qry.Append(" where ")
			qry.Append(where)
			qry.Append(";")
		End Sub

		''' <summary>
		''' Key for a table and column pair. Both names are lowercased so matches ignore case, and
		''' the hash uses only the column, which keeps it consistent with Equals.
		''' </summary>
		Private Class clsFieldKey
			Private _tabName As String
			Private _colName As String

			Public Sub New(ByVal tabName As String, ByVal colName As String)
				_tabName = tabName.ToLower
				_colName = colName.ToLower
			End Sub

			Public ReadOnly Property tabName() As String
				Get
					Return _tabName
				End Get
			End Property

			Public ReadOnly Property colName() As String
				Get
					Return _colName
				End Get
			End Property

			Public Overrides Function Equals(ByVal obj As Object) As Boolean
				Return _colName = CType(obj, clsFieldKey)._colName AndAlso _tabName = CType(obj, clsFieldKey)._tabName
			End Function

			Public Overrides Function GetHashCode() As Integer
				Return _colName.GetHashCode
			End Function
		End Class
	End Class


End Class
