' List sources for lookup controls. Module l reads comuni, cer and plant activities from the
' application's mdb, and companies and users from db. Module ls reads coded lists from _list,
' filtered by nameList.
Imports nsControls
Imports nsClient

Module l
    ''' <summary>
    ''' modAvvio.app must be set before module l is first used, because its fields are built then
    ''' and read app.mdb.
    ''' </summary>
    Public comuni As New clsSourceControlListMdb_OnlyValue(modAvvio.app.mdb, _
                                              "Select id, cap, comune, provincia, frazione, istatComune, istatProvincia from comuni", "")
    Public cer As New clsSourceControlListMdb_OnlyValue(modAvvio.app.mdb, _
                                              "Select id, cer, descrizioneCer from cer", "")
    Public attivitaImpiantiDestinazione As New clsSourceControlListMdb_OnlyValue(modAvvio.app.mdb, _
                                              "Select id, rda, codice, descrizione from attivitaImpiantiDestinazione", "")

    Public aziende As New clsSourceControlListSql(db, "select id, ragioneSociale from aziende", "ragioneSociale")

    ''' <summary>
    ''' frmMUsers and frmVUsers clear this source after a user is saved or deleted.
    ''' </summary>
    Public utenti As New nsControls.clsSourceControlListSql(db, "select id, nomeCompleto from _users", "nomeCompleto")

End Module

Module ls
    ''' <summary>
    ''' code is aliased to id. The third argument here is "value", but it is "id" for the three
    ''' lists below.
    ''' </summary>
    Public statoFisico As New clsSourceControlListSql(db, "select code as id, value from _list where nameList='statoFisico'", "value")
    Public classePericolosita As New clsSourceControlListSql(db, "select code as id, value from _list where nameList='classePericolosita'", "id")
    Public trasportoACuraDi As New clsSourceControlListSql(db, "select code as id, value from _list where nameList='trasportoACuraDi'", "id")
    Public causaleTrasporto As New clsSourceControlListSql(db, "select code as id, value from _list where nameList='causaleTrasporto'", "id")

End Module
