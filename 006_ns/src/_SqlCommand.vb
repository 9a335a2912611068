Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Server

Public Module _SqlCommand
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub ndAddParameterTable(ByVal cmd As SqlCommand, parTableName As String, lstInt32 As IEnumerable(Of Int32), blnDistinct As Boolean)
        ' Int32 values go into a one-column table named "id" of SQL type Int, typed as the server
        ' table type "intTableType".
        ndAddParameterTable(Of Int32)(cmd, parTableName, lstInt32, blnDistinct, SqlDbType.Int, "intTableType")
    End Sub

    ''' <summary>
    ''' Crea un parametro tabella da lista IEnumerable(of Int64) da passare a query
    ''' </summary>
    ''' <param name="parTableName">Nome tabella da impostare come parametro. ed utilizzato nella query per accedere al parametro come tabella.</param>
    ''' <param name="lstInt64">lista di Int64</param>
    ''' <param name="blnDistinct">ricavare solo valori distinti da oggetto lista</param>
    ''' <remarks>Il "Tipo" SqlDbType.BigInt e "Tipo" tabella bigIntTableType sono costanti.
    ''' La tabella contiene una colonna chiamata id con tipo gestito dal "Tipo" bigIntTableType.</remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub ndAddParameterTable(ByVal cmd As SqlCommand, parTableName As String, lstInt64 As IEnumerable(Of Int64), blnDistinct As Boolean)
        ndAddParameterTable(Of Int64)(cmd, parTableName, lstInt64, blnDistinct, SqlDbType.BigInt, "bigIntTableType")
    End Sub

    ''' <summary>
    ''' Shared body for both overloads. The caller supplies the SqlDbType and the server table type
    ''' name, and they must agree with the column declared in that table type.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Private Sub ndAddParameterTable(Of T)(ByVal cmd As SqlCommand, parTableName As String, lstValori As IEnumerable(Of T), blnDistinct As Boolean, dbType As SqlDbType, tableTypeName As String)
        If blnDistinct Then lstValori = lstValori.ndGetDistinctValue
        Dim dateTable As New SqlMetaData("id", dbType)

        'non ho trovato nessun modo al volo x contare gli oggetti in un Ienumerable
        Dim rowDatas(lstValori.Count - 1) As SqlDataRecord
        ' The array is sized from Count before the loop, so lstValori is enumerated twice and must
        ' yield the same items both times.
        Dim i As Int32 = 0
        For Each v In lstValori
            ' Every record uses the same single-column metadata, so each value becomes one row of
            ' column "id".
            Dim sqlDRec As New SqlDataRecord({dateTable})
            sqlDRec.SetValue(0, v)
            rowDatas(i) = sqlDRec
            i += 1
        Next

        'Se la lista non ha Item passo Nothing al posto della tabella
        If rowDatas.Count = 0 Then rowDatas = Nothing

        ' Setting the type to Structured replaces the type AddWithValue inferred. TypeName must
        ' name a table type that exists on the server.
        cmd.Parameters.AddWithValue(parTableName, rowDatas).SqlDbType = SqlDbType.Structured
        cmd.Parameters(parTableName).TypeName = tableTypeName
    End Sub

End Module
