-- Stands in for SQL Server: an ERP company database (e.g. CDN_Firma_Demo), schema cdn, with the
-- rows a fresh install holds.
create schema cdn;
create table cdn.Towary (Twr_TwrId serial primary key, Twr_Kod varchar(50), Twr_Nazwa varchar(255), Twr_Opis text,
  Twr_EAN varchar(50), Twr_NumerKat varchar(50), Twr_KodDostawcy varchar(50), Twr_JM varchar(20),
  Twr_Stawka numeric(5,2) default 23, Twr_Flaga int default 2, Twr_StawkaZak numeric(5,2) default 23,
  Twr_FlagaZak int default 2, Twr_TwGGIDNumer int default 0, Twr_Produkt int default 0, Twr_Typ int default 1,
  Twr_KV7ID int null, Twr_JMCalkowite int default 0, Twr_SplitPay int default 0, Twr_KntId int null,
  Twr_EdycjaNazwy int default 0, Twr_EdycjaOpisu int default 0);
create table cdn.TwrGrupy (TwG_TwGID serial primary key, TwG_GIDTyp int, TwG_GIDNumer int, TwG_GrOTyp int,
  TwG_GrONumer int, TwG_Kod varchar(50), TwG_Nazwa varchar(255));
create table cdn.TwrEan (TwE_TwEID serial primary key, TwE_TwrId int, TwE_EAN varchar(50), TwE_JM varchar(20));
create table cdn.TwrJMZ (TwJZ_TwJZID serial primary key, TwJZ_TwrId int, TwJZ_JM varchar(20),
  TwJZ_JMPrzelicznikL numeric(15,4), TwJZ_JMPrzelicznikM numeric(15,4));
create table cdn.TwrCeny (TwC_TwCID serial primary key, TwC_TwrID int, TwC_TwCNumer int, TwC_Wartosc numeric(15,2));
create table cdn.Kontrahenci (Knt_KntId serial primary key, Knt_Kod varchar(50), Knt_Nazwa1 varchar(255),
  Knt_Nip varchar(20), Knt_Nieaktywny int default 0);
create table cdn.Grupy (Gru_GruID serial primary key, Gru_Typ int, Gru_Nazwa varchar(50), Gru_Opis varchar(255));
create table cdn.KodyJPKV7 (KV7_KV7ID serial primary key, KV7_Kod varchar(20), KV7_Opis varchar(255));
create table cdn.DefAtrybuty (DeA_DeAId serial primary key, DeA_Kod varchar(50), DeA_Nazwa varchar(255),
  DeA_Format int, DeA_Typ int default 1, DeA_Zalezny int default 0);
create table cdn.TwrAtrybuty (TwA_TwAId serial primary key, TwA_TwrId int, TwA_DeAId int, TwA_WartoscTxt varchar(1024),
  TwA_DABID int null, TwA_ESklep int default 0);
create table cdn.DaneBinarne (DAB_DABID serial primary key, DAB_Nazwa varchar(255), DAB_NazwaPliku varchar(255),
  DAB_Sciezka varchar(1024), DAB_Rozmiar int);
create table cdn.DaneBinarneLinki (DBL_DBLID serial primary key, DBL_TwrID int, DBL_DABID int, DBL_NazwaPliku varchar(255),
  DBL_Sciezka varchar(1024), DBL_WBazie int, DBL_FileMode int, DBL_Typ int, DBL_ESklep int);

insert into cdn.TwrGrupy (TwG_GIDTyp, TwG_GIDNumer, TwG_GrOTyp, TwG_GrONumer, TwG_Kod, TwG_Nazwa)
  values (-16, 0, -16, 0, 'GŁÓWNA', 'Grupa główna');
insert into cdn.Grupy (Gru_Typ, Gru_Nazwa, Gru_Opis) values (32, 'szt', 'sztuka');
insert into cdn.KodyJPKV7 (KV7_Kod, KV7_Opis)
  select 'GTU_' || lpad(n::text, 2, '0'), 'Grupa towarowa GTU_' || lpad(n::text, 2, '0') from generate_series(1, 13) n;
