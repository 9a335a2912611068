' Holds the application startup hooks. fnInitializeApplication takes the shared app and publishes
' a clsFP instance through .NET remoting under the name remObjectFP. It then seeds the database:
' one defaultValue row if that table is empty, and the trasportoACuraDi and causaleTrasporto value
' lists in _list if they are missing. fnRegisterType maps the base app and user-info types to this
' project's subclasses in the container.
Imports ns
Imports ns.nsDB
Imports ns.nsControls
Imports nsServer
Public Class clsOpStandard
    Implements nsServer.IOpStandard

    Private FP As clsFP

    Public Sub fnInitializeApplication() Implements nsServer.iOpStandard.fnInitializeApplication
        app = nsServer.modAvvio.app
        FP = New clsFP
        System.Runtime.Remoting.RemotingServices.Marshal(FP, "remObjectFP")

        ' carica parametri
        Dim num As Integer = db.fnExeScalar("Select count(*) from defaultValue")
        ' The seeded row holds only a new id. Because it is inserted only when the table is empty,
        ' restarts never add a second row.
        If num = 0 Then
            Using cn = db.fnOpenCn()
                Dim t = cn.BeginTransaction
                Dim rec = New clsSqlRowInsert(Of Long)(db, t, "defaultValue", "id")
                rec.fnEsegui(db.fnNewId)
                t.Commit()
            End Using
        End If
        Using cn = db.fnOpenCn()
            Dim t = cn.BeginTransaction
            num = _DbTransaction.ndExeScalar(t, "select count(*) from _list where nameList='trasportoACuraDi'")
            ' Each list is checked separately by nameList. A list that already has any entry is
            ' left as it is, and its codes 0, 10 and 20 are not re-added.
            If num = 0 Then
                t.ndInsertValues("_list", "id", db.fnNewId, "nameList", "trasportoACuraDi", "code", 0, "value", "mittente")
                t.ndInsertValues("_list", "id", db.fnNewId, "nameList", "trasportoACuraDi", "code", 10, "value", "destinatario")
                t.ndInsertValues("_list", "id", db.fnNewId, "nameList", "trasportoACuraDi", "code", 20, "value", "vettore")
            End If
            num = _DbTransaction.ndExeScalar(t, "select count(*) from _list where nameList='causaleTrasporto'")
            If num = 0 Then
                t.ndInsertValues("_list", "id", db.fnNewId, "nameList", "causaleTrasporto", "code", 0, "value", "vendita")
                t.ndInsertValues("_list", "id", db.fnNewId, "nameList", "causaleTrasporto", "code", 10, "value", "passaggio interno")
            End If

            ' Both lists are committed together. If an exception occurs before this point, neither
            ' list is committed.
            t.Commit()
        End Using
    End Sub

    Public Sub fnRegisterType() Implements nsServer.iOpStandard.fnRegisterType
        ' ContainerControlledLifetimeManager makes the app one shared instance. clsUserInfo is
        ' registered without a lifetime manager, so each resolve creates a new object.
        ui.RegisterType(Of nsServer.clsApp, modAvvio.clsApp)(New Unity.Lifetime.ContainerControlledLifetimeManager)
        ui.RegisterType(Of nsControls.clsUserInfo, modAvvio.clsUserInfo)()

    End Sub
End Class
