-- The application's database (T-SQL): tables, the id allocator fnNewId, the documents database $(DB)_DOC and the seed a first start needs.
-- Applied through the SQL Server stand-in: TdsServer apply database.sql <database> <user> <password> [postgres connection string]
-- Seeded users: prg (password prg) and Amministratore (password admin); passwords are SHA1 over UTF-8, as frmLogin hashes them.
create database [$(DB)_DOC]
GO
use [$(DB)_DOC]
GO
create table _doc (id bigint not null primary key, data varbinary(max) null)
GO
create database [$(DB)]
GO
use [$(DB)]
GO
-- ids are unique across all tables: fnNewId hands out [ris, ris+range-1] and moves id on; _log numbers its entries downwards from -1, apart from them
create table _id (id bigint not null, idMaxUsable bigint null)
create table _list (id bigint not null primary key, nameList varchar(50) not null, code int not null, value varchar(255) null)
create table _users (id bigint not null primary key, userName varchar(50) not null unique, password varbinary(20) null, nomeCompleto varchar(100) null default '',
    flgAmministratore bit null default 0, flgImpersonate bit null default 0, flgSegreteria bit null default 0, flgAgente bit null default 0, dataInizioPwd datetime null)
create table _Settings (id bigint not null primary key, id_users bigint null, chiave varchar(255) not null, valore image null)
create table _doc (id bigint not null primary key, name varchar(255) null, extension varchar(20) null, id_users__create bigint null, id_users__modify bigint null,
    dateCreate datetime null, dateModify datetime null, size bigint null, compress bit null default 0)
create table _log (id bigint identity(-1,-1) not null primary key, logEntryType smallint null, [time] datetime null, hostName varchar(100) null, IP varchar(50) null,
    source varchar(255) null, operation varchar(255) null, msg varchar(max) null, details varchar(max) null, data varbinary(max) null, durata decimal(18,3) null)
create table documenti (id bigint not null primary key, id_doc bigint null, tipo varchar(50) null default '', cancel bit null default 0,
    id_formulari bigint null, id_aziende bigint null, id_ddt bigint null)
create table defaultValue (id bigint not null primary key, ragioneSociale varchar(100) null default '', codiceFiscale varchar(16) null default '',
    partitaIVA varchar(11) null default '', autAlbo varchar(50) null default '', autAlboData datetime null,
    slIndirizzo varchar(100) null default '', slNCivico varchar(10) null default '', slCAP varchar(5) null default '', slComune varchar(100) null default '',
    slProvincia varchar(2) null default '', slIstatComune varchar(10) null default '', slIstatProvincia varchar(10) null default '',
    ulIndirizzo varchar(100) null default '', ulNCivico varchar(10) null default '', ulCAP varchar(5) null default '', ulComune varchar(100) null default '',
    ulProvincia varchar(2) null default '', ulIstatComune varchar(10) null default '', ulIstatProvincia varchar(10) null default '')
create table aziende (id bigint not null primary key, ragioneSociale varchar(100) null default '', descrizione varchar(255) null default '',
    partitaIva varchar(11) null default '', codiceFiscale varchar(16) null default '', autAlbo varchar(50) null default '', autAlboData datetime null,
    destinatario bit null default 0, trasportatore bit null default 0, intermediario bit null default 0)
create table aziende_sedi (id bigint not null primary key, id_Padre bigint not null, nRiga smallint not null,
    sedeLegale bit null default 0, indirizzo varchar(100) null default '', nCivico varchar(10) null default '', CAP varchar(5) null default '',
    comune varchar(100) null default '', provincia varchar(2) null default '', istatComune varchar(10) null default '', istatProvincia varchar(10) null default '',
    unique (id_Padre, nRiga))
create table formulari (id bigint not null primary key, tipoRecord smallint not null default 0, dataRegistrazione datetime not null, nRegistrazione int null,
    dataFormulario datetime null, nFormulario varchar(50) null default '', cer varchar(20) null default '', descrizioneCer varchar(255) null default '',
    statoFisico smallint null, classePericolosita int null, carChimicoFisiche varchar(255) null default '', nColli varchar(50) null default '',
    codAttivitaDest varchar(10) null default '', quantitaKg decimal(18,3) null, quantitaLitri decimal(18,3) null, quantitaMc decimal(18,3) null,
    quantitaKgVerificato decimal(18,3) null, pesoDaVerificare bit null default 0, percorso varchar(255) null default '', normativaADR bit null default 0,
    annotazioni varchar(max) null default '', stringaCarico varchar(max) null default '', scaricatoCompletamente bit null default 0,
    id_Aziende__Des bigint null, desRagioneSociale varchar(100) null default '', desCodiceFiscale varchar(16) null default '', desAutAlbo varchar(50) null default '',
    desAutAlboData datetime null, desIndirizzo varchar(100) null default '', desNCivico varchar(10) null default '', desCAP varchar(5) null default '',
    desComune varchar(100) null default '', desProvincia varchar(2) null default '', desIstatComune varchar(10) null default '', desIstatProvincia varchar(10) null default '',
    id_Aziende__Tra bigint null, traRagioneSociale varchar(100) null default '', traCodiceFiscale varchar(16) null default '', traAutAlbo varchar(50) null default '',
    traAutAlboData datetime null, traIndirizzo varchar(100) null default '', traNCivico varchar(10) null default '', traCAP varchar(5) null default '',
    traComune varchar(100) null default '', traProvincia varchar(2) null default '', traIstatComune varchar(10) null default '', traIstatProvincia varchar(10) null default '',
    traStabilimento varchar(100) null default '', traContoProprio bit null default 0, traTarga varchar(20) null default '', traTargaRimorchio varchar(20) null default '',
    traCognomeNome varchar(100) null default '', traDataInizioTrasporto datetime null,
    id_Aziende__Int bigint null, intRagioneSociale varchar(100) null default '', intCodiceFiscale varchar(16) null default '', intAutAlbo varchar(50) null default '',
    intAutAlboData datetime null, intIndirizzo varchar(100) null default '', intNCivico varchar(10) null default '', intCAP varchar(5) null default '',
    intComune varchar(100) null default '', intProvincia varchar(2) null default '', intIstatComune varchar(10) null default '', intIstatProvincia varchar(10) null default '')
create table formulari_scarichi (id bigint not null primary key, id_Padre bigint not null, nRiga smallint not null,
    id_formulari__S bigint null, quantitaKg__S decimal(18,3) null, unique (id_Padre, nRiga))
create table ddt (id bigint not null primary key, protocollo int null, data datetime null,
    id_Aziende__Des bigint null, desRagioneSociale varchar(100) null default '', desCodiceFiscale varchar(16) null default '', desPartitaIva varchar(11) null default '',
    desIndirizzo varchar(100) null default '', desNCivico varchar(10) null default '', desCAP varchar(5) null default '', desComune varchar(100) null default '',
    desProvincia varchar(2) null default '',
    id_Aziende__Tra bigint null, traRagioneSociale varchar(100) null default '', traCodiceFiscale varchar(16) null default '', traPartitaIva varchar(11) null default '',
    traIndirizzo varchar(100) null default '', traNCivico varchar(10) null default '', traCAP varchar(5) null default '', traComune varchar(100) null default '',
    traProvincia varchar(2) null default '',
    luogoCompilazione varchar(100) null default '', dataCompilazione datetime null, mezzoTarga varchar(20) null default '',
    ls_trasportoACuraDi smallint null, ls_causaleTrasporto smallint null, note varchar(max) null default '')
create table ddt_articoli (id bigint not null primary key, id_Padre bigint not null, nRiga smallint not null,
    articolo varchar(255) null default '', unitaMisura varchar(20) null default '', quantita decimal(18,3) null, unique (id_Padre, nRiga))
GO
create procedure fnNewId @range int, @ris bigint output as
begin
    update _id set id = id + @range
    select @ris = id - @range from _id
end
GO
insert into _id (id, idMaxUsable) values (1000, null)
insert into _users (id, userName, password, nomeCompleto, flgAmministratore) values (101, 'prg', 0x239fcbd20cdf15221a7123c99df47c85c25a16f1, 'prg', 1)
insert into _users (id, userName, password, nomeCompleto, flgAmministratore) values (102, 'Amministratore', 0xd033e22ae348aeb5660fc2140aec35850c4da997, 'Amministratore', 1)
insert into _list (id, nameList, code, value) values (1, 'statoFisico', 1, '1 - Solido pulverulento')
insert into _list (id, nameList, code, value) values (2, 'statoFisico', 2, '2 - Solido non pulverulento')
insert into _list (id, nameList, code, value) values (3, 'statoFisico', 3, '3 - Fangoso palabile')
insert into _list (id, nameList, code, value) values (4, 'statoFisico', 4, '4 - Liquido')
insert into _list (id, nameList, code, value) values (11, 'classePericolosita', 1, 'HP1 Esplosivo')
insert into _list (id, nameList, code, value) values (12, 'classePericolosita', 2, 'HP2 Comburente')
insert into _list (id, nameList, code, value) values (13, 'classePericolosita', 3, 'HP3 Infiammabile')
insert into _list (id, nameList, code, value) values (14, 'classePericolosita', 4, 'HP4 Irritante')
insert into _list (id, nameList, code, value) values (15, 'classePericolosita', 5, 'HP5 Tossicità specifica per organi bersaglio')
insert into _list (id, nameList, code, value) values (16, 'classePericolosita', 6, 'HP6 Tossicità acuta')
insert into _list (id, nameList, code, value) values (17, 'classePericolosita', 7, 'HP7 Cancerogeno')
insert into _list (id, nameList, code, value) values (18, 'classePericolosita', 8, 'HP8 Corrosivo')
insert into _list (id, nameList, code, value) values (19, 'classePericolosita', 9, 'HP9 Infettivo')
insert into _list (id, nameList, code, value) values (20, 'classePericolosita', 10, 'HP10 Tossico per la riproduzione')
insert into _list (id, nameList, code, value) values (21, 'classePericolosita', 11, 'HP11 Mutageno')
insert into _list (id, nameList, code, value) values (22, 'classePericolosita', 12, 'HP12 Liberazione di gas a tossicità acuta')
insert into _list (id, nameList, code, value) values (23, 'classePericolosita', 13, 'HP13 Sensibilizzante')
insert into _list (id, nameList, code, value) values (24, 'classePericolosita', 14, 'HP14 Ecotossico')
insert into _list (id, nameList, code, value) values (25, 'classePericolosita', 15, 'HP15 Rifiuto che non possiede direttamente una delle caratteristiche di pericolo')
GO
