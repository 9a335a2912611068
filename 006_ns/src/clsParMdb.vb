Imports System.data.oledb

''' <summary>
''' Reads and writes binary values kept in tables of an Access database, one row per key. Only the
''' key value is passed as a parameter; field, table and key names go into the SQL text as given.
''' </summary>
Public Class clsParMdb

    Friend _cn As OleDbConnection
    Friend _fileName As String

    ''' <summary>
    ''' Returns the byte array, or Nothing when the field is NULL or no row has the key, since
    ''' ExecuteScalar then gives Nothing and casts to Nothing.
    ''' </summary>
    Overloads Public Function ndRead(ByVal nomeCampo As String, ByVal nomeTabella As String, ByVal nomeKey As String, ByVal key As String) As Object
        Dim cm As New OleDbCommand("", cn)
        cm.CommandText = "select " & nomeCampo & " from " & nomeTabella & " where " & nomeKey & "=@key"
        cm.Parameters.Add("@key", OleDbType.VarChar).Value = key
        Dim res As Object = cm.ExecuteScalar
        If res Is DBNull.Value Then Return Nothing
        Return CType(res, Byte())
    End Function

    Public Sub ndWrite(ByVal nomeCampo As String, ByVal nomeTabella As String, ByVal nomeKey As String, ByVal key As String, ByVal value As Object)
        Dim cm As New OleDbCommand("", cn)
        cm.CommandText = "Update " & nomeTabella & " set " & nomeCampo & "=@value where " & nomeKey & "=@key"

        If TypeOf value Is Byte() Then
            cm.Parameters.Add("@value", OleDbType.Binary).Value = value
        Else
            Throw New Exception("Tipo del campo value non supportato nel metodo clsMdbPar.write")
        End If

        cm.Parameters.Add("@key", OleDbType.VarChar).Value = key
        If cm.ExecuteNonQuery() = 0 Then
            cm.CommandText = "Insert into " & nomeTabella & " (" & nomeCampo & ", " & nomeKey & ") values (@value, @key)"
            cm.ExecuteNonQuery()
        End If
    End Sub

    Public Sub New(ByVal fileName As String)
        Me.New(fileName, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & fileName & ";Persist Security Info=True")
    End Sub

    Public Sub New(ByVal fileName As String, ByVal cnString As String)
        _fileName = fileName
        _cn = New OleDbConnection(cnString)
    End Sub

    ''' <summary>
    ''' Opens the connection on first use and keeps it open for later calls.
    ''' </summary>
    Private ReadOnly Property cn As OleDbConnection
        Get
            If _cn.State <> ConnectionState.Open Then _cn.Open()
            Return _cn
        End Get
    End Property
End Class
