Imports System.text
Imports System.data.sqlclient
Imports ndEnum
Namespace nsDB
''' <summary>
''' Builds and runs a parameterized UPDATE of one table row chosen by key. Columns are registered
''' through the default property, and the SQL text is rebuilt only when a new column appears, so one
''' object can update many rows inside the same transaction.
''' </summary>
Public Class clsSqlRowUpdate(Of colKeyType)
   Implements IRowUpsert(Of colKeyType)
   Public cmdUp As SqlCommand
   Private commandTextToRefresh As Boolean
   Private _db As clsSqlDb
   Private _nomeTab As String
   Private _colNameKey As String

   ''' <summary>
   ''' The key parameter is added first, at index 0. GeneraCommandtext relies on that position: it
   ''' skips index 0 when it builds the SET list. Its SQL type comes from the table metadata.
   ''' </summary>
   Sub New(ByVal db As clsSqlDb, ByVal t As SqlTransaction, ByVal nomeTab As String, ByVal colNameKey As String)
      _db = db
      _nomeTab = nomeTab
      _colNameKey = colNameKey
      commandTextToRefresh = True
      cmdUp = New SqlCommand("", t.Connection, t)
      cmdUp.Parameters.Add("@" & colNameKey, db(nomeTab).lstCampi(colNameKey).dataType)
   End Sub

   ''' <summary>
   ''' Accepts a name with or without the leading "@". The getter fails for a column that was never
   ''' assigned, because no parameter exists for it yet.
   ''' </summary>
   Default Public Property par(ByVal parametro As String) As Object
      Get
         Dim nomePar As String
         nomePar = IIf(parametro.StartsWith("@"), parametro, "@" & parametro)
         Return cmdUp.Parameters(nomePar).Value
      End Get
      Set(ByVal value As Object)
         Dim nomePar As String
         nomePar = IIf(parametro.StartsWith("@"), parametro, "@" & parametro)
         ' A new column makes the cached SQL text stale. Its SQL type is read from lstCampi, so a
         ' name that is not a column of the table fails at this point.
         If Not cmdUp.Parameters.Contains(nomePar) Then
            Me.commandTextToRefresh = True
            cmdUp.Parameters.Add(nomePar, _db(_nomeTab).lstCampi(nomePar.Substring(1)).dataType)
         End If
         ' Nothing is stored as DBNull, so the column is written as SQL NULL.
         cmdUp.Parameters(nomePar).Value = If(value, System.DBNull.Value)
      End Set
   End Property

   ''' <summary>
   ''' Returns the same object so calls can be chained, e.g. row.add("nome", x).add("qta",
   ''' 3).fnEsegui(id).
   ''' </summary>
   Public Function add(col As String, value As Object) As IRowUpsert(Of colKeyType) Implements IRowUpsert(Of colKeyType).add
      Me(col) = value
      Return Me
   End Function
   ''' <summary>
   ''' Parameter values persist between calls. Each execution therefore writes every column ever
   ''' added, using the value it was last given.
   ''' </summary>
   Public Overloads Sub fnEsegui(ByVal id As colKeyType) Implements IRowUpsert(Of colKeyType).fnEsegui
      If Me.commandTextToRefresh Then
         GeneraCommandtext()
      End If
      cmdUp.Parameters("@" & _colNameKey).Value = id
      cmdUp.ExecuteNonQuery()
   End Sub
   Private Sub GeneraCommandtext()
      Dim str As New System.Text.StringBuilder(200)
      str.Append("Update ")
      str.Append(_nomeTab)
      str.Append(" set ")
      For i As Integer = 1 To cmdUp.Parameters.Count - 1
         If i > 1 Then
            str.Append(", ")
         End If
         str.Append(cmdUp.Parameters(i).ParameterName.Substring(1))
         str.Append("=")
         str.Append(cmdUp.Parameters(i).ParameterName)
      Next
      str.Append(" where " & _colNameKey & "=@" & _colNameKey)
      cmdUp.CommandText = str.ToString
      commandTextToRefresh = False
   End Sub
End Class
''' <summary>
''' Builds and runs a parameterized INSERT whose key value is always supplied by the caller. It
''' follows the same lazy-rebuild scheme as clsSqlRowUpdate.
''' </summary>
Public Class clsSqlRowInsert(Of colKeyType)
   Implements IRowUpsert(Of colKeyType)
   Public cmdIns As SqlCommand
   Private commandTextToRefresh As Boolean
   Private _db As clsSqlDb
   Private _nomeTab As String
   Private _colNameKey As String

   Sub New(ByVal db As clsSqlDb, ByVal t As SqlTransaction, ByVal nomeTab As String, ByVal colNameKey As String)
      _db = db
      _nomeTab = nomeTab
      _colNameKey = colNameKey
      commandTextToRefresh = True
      cmdIns = New SqlCommand("", t.Connection, t)
      cmdIns.Parameters.Add("@" & colNameKey, db(nomeTab).lstCampi(colNameKey).dataType)
   End Sub

   Default Public Property par(ByVal parametro As String) As Object
      Get
         Dim nomePar As String
         nomePar = IIf(parametro.StartsWith("@"), parametro, "@" & parametro)
         Return cmdIns.Parameters(nomePar).Value
      End Get
      Set(ByVal value As Object)
         Dim nomePar As String
         nomePar = IIf(parametro.StartsWith("@"), parametro, "@" & parametro)
         If Not cmdIns.Parameters.Contains(nomePar) Then
            Me.commandTextToRefresh = True
            cmdIns.Parameters.Add(nomePar, _db(_nomeTab).lstCampi(nomePar.Substring(1)).dataType)
         End If
         cmdIns.Parameters(nomePar).Value = If(value, System.DBNull.Value)
      End Set
   End Property

   Public Function add(col As String, value As Object) As IRowUpsert(Of colKeyType) Implements IRowUpsert(Of colKeyType).add
      Me(col) = value
      Return Me
   End Function
   ''' <summary>
   ''' Like the update, every column added so far is inserted with its last assigned value, and the
   ''' key is set just before execution.
   ''' </summary>
   Public Overloads Sub fnEsegui(ByVal id As colKeyType) Implements IRowUpsert(Of colKeyType).fnEsegui
      If Me.commandTextToRefresh Then
         generaCommandText()
      End If
      cmdIns.Parameters("@" & _colNameKey).Value = id
      cmdIns.ExecuteNonQuery()
   End Sub
   Private Sub generaCommandText()
      Dim str As New System.Text.StringBuilder(200)
      str.Append("Insert Into ")
      str.Append(_nomeTab)
      str.Append(" (" & _colNameKey)
      For i As Integer = 1 To cmdIns.Parameters.Count - 1
         str.Append(", ")
         str.Append(cmdIns.Parameters(i).ParameterName.Substring(1))
      Next
      str.Append(") values (")
      str.Append("@" & _colNameKey)
      For i As Integer = 1 To cmdIns.Parameters.Count - 1
         str.Append(", ")
         str.Append(cmdIns.Parameters(i).ParameterName)
      Next
      str.Append(")")
      cmdIns.CommandText = str.ToString
      commandTextToRefresh = False
   End Sub
End Class

''' <summary>
''' Copies one row to a new key through INSERT ... SELECT on the same table. Columns assigned
''' through the default property override the copied values. Unlike the other two builders, it does
''' not implement IRowUpsert.
''' </summary>
Public Class clsSqlRowCopy(Of colKeyType)
   Public cmdCopy As SqlCommand
   Private commandTextToRefresh As Boolean
   Private _db As clsSqlDb
   Private _nomeTab As String
   Private _colNameKey As String

   Sub New(ByVal db As clsSqlDb, ByVal t As SqlTransaction, ByVal nomeTab As String, ByVal colNameKey As String)
      _db = db
      _nomeTab = nomeTab
      _colNameKey = colNameKey
      commandTextToRefresh = True
      cmdCopy = New SqlCommand("", t.Connection, t)
      cmdCopy.Parameters.Add("@__idSource", db(nomeTab).lstCampi(colNameKey).dataType)
      cmdCopy.Parameters.Add("@" & colNameKey, db(nomeTab).lstCampi(colNameKey).dataType)
   End Sub

   Default Public Property par(ByVal parametro As String) As Object
      Get
         Dim nomePar As String
         nomePar = IIf(parametro.StartsWith("@"), parametro, "@" & parametro)
         Return cmdCopy.Parameters(nomePar).Value
      End Get
      Set(ByVal value As Object)
         Dim nomePar As String
         nomePar = IIf(parametro.StartsWith("@"), parametro, "@" & parametro)
         If Not cmdCopy.Parameters.Contains(nomePar) Then
            Me.commandTextToRefresh = True
            cmdCopy.Parameters.Add(nomePar, _db(_nomeTab).lstCampi(nomePar.Substring(1)).dataType)
         End If
         ' The value is assigned exactly as passed, without the DBNull substitution the update and
         ' insert builders apply.
         cmdCopy.Parameters(nomePar).Value = value
      End Set
   End Property

   Public Function add(col As String, value As Object) As clsSqlRowCopy(Of colKeyType)
      Me(col) = value
      Return Me
   End Function
   ''' <summary>
   ''' The source key selects the row to copy, and the destination key becomes the new row's key
   ''' value.
   ''' </summary>
   Public Overloads Sub fnEsegui(ByVal idSource As colKeyType, ByVal idDestination As colKeyType)
      If Me.commandTextToRefresh Then
         generaCommandText()
      End If
      cmdCopy.Parameters("@__idSource").Value = idSource
      cmdCopy.Parameters("@" & _colNameKey).Value = idDestination
      cmdCopy.ExecuteNonQuery()
   End Sub
   Private Sub generaCommandText()
      Dim str As New System.Text.StringBuilder(500)
      str.Append("Insert Into ")
      str.Append(_nomeTab)
      str.Append(" (")
      Dim l As List(Of String) = _db.lstTab(_nomeTab).lstNomiCampi
      For Each s As String In l
         str.Append(s & ",")
      Next
      ' Drops the trailing comma left by the loop, then closes the column list.
      str.Remove(str.Length - 1, 1).Append(")")
      str.Append(" select ")
      For Each s As String In l
         If cmdCopy.Parameters.Contains("@" & s) Then
            str.Append("@" & s & ",")
         Else
            str.Append(s & ",")
         End If
      Next
      str.Remove(str.Length - 1, 1)
      str.Append(" from " & _nomeTab & " where " & _colNameKey & "=@__idSource")
      cmdCopy.CommandText = str.ToString
      commandTextToRefresh = False
   End Sub

End Class
End Namespace
