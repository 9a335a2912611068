Imports System.Data.SqlClient
Imports Xunit

''' <summary>
''' The project's own database code (ns nsDB.clsSqlDb) against the SQL Server stand-in, on the database of the schema.
''' </summary>
Public Class SqlDbTests
    ''' <summary>
    ''' Tests clsSqlDb against a live database. One test reads table and column metadata. The other
    ''' writes a _list row inside a rolled-back transaction and checks that nothing remains; it then
    ''' inserts the row for real, reads it back through a parameterized query and deletes it.
    ''' </summary>
    Private db As New ns.nsDB.clsSqlDb("127.0.0.1", "rifiuti", "rifiuti", "rifiuti", 1, 5)

    <Fact>
    Public Sub TablesAndColumnInfoLoad()
        Assert.True(db.lstTab.ContainsKey("aziende_sedi"))
        Dim c = db.tab("aziende").lstCampi("ragioneSociale")
        Assert.Equal(SqlDbType.VarChar, c.dataType)
        Assert.True(c.nullable)
        Assert.False(db.tab("aziende").lstCampi("id").nullable)
    End Sub

    <Fact>
    Public Sub UpdateThenInsertWritesARow_RollbackUndoesIt_ParametersReadBackTyped()
        ' The random offset above max(id) makes a clash with an existing id unlikely across
        ' repeated runs.
        Dim id As Long = CLng(db.fnExeScalar("select max(id) from _list")) + 1000 + New Random().Next(1, 100000)
        Dim values As New Dictionary(Of String, Object) From {{"id", id}, {"nameList", "prova"}, {"code", 7}, {"value", "sette"}}
        Using cn = db.fnOpenCn()
            Dim t = cn.BeginTransaction
            ' The insert runs only when the update matched no row; both commands use the same
            ' connection and transaction, so Rollback undoes either.
            Dim upd = db.getCmdUpdate("_list", "id", values) : upd.Connection = cn : upd.Transaction = t
            If upd.ExecuteNonQuery() = 0 Then
                Dim ins = db.getCmdInsert("_list", values) : ins.Connection = cn : ins.Transaction = t
                Assert.Equal(1, ins.ExecuteNonQuery())
            End If
            t.Rollback()
        End Using
        ' A count of 0 shows the rollback removed the row.
        Assert.Equal(0, CInt(db.fnExeScalar("select count(*) from _list where id = " & id)))

        Using cn = db.fnOpenCn()
            Dim ins = db.getCmdInsert("_list", values) : ins.Connection = cn
            ins.ExecuteNonQuery()
        End Using
        Dim cmd As New SqlCommand("select code, value from _list where id = @id and nameList = @nome")
        cmd.Parameters.AddWithValue("@id", id)
        cmd.Parameters.AddWithValue("@nome", "prova")
        Dim dr = db.fnExeDR(cmd)
        ' Checks that code comes back typed as Integer, not as a string.
        Assert.IsType(Of Integer)(dr("code"))
        Assert.Equal(7, dr("code"))
        Assert.Equal("sette", dr("value"))
        ' This cleanup is skipped when an earlier assertion fails.
        db.fnExeNonQuery("delete from _list where id = " & id)
    End Sub
End Class
