-- Stands in for SQL Server: the ERP's configuration database (CDN_KNF_Konfiguracja), schema cdn.
-- The companies are listed in cdn.Bazy by servers.sh.
create schema cdn;
create table cdn.Bazy (Baz_BazID serial primary key, Baz_Nazwa varchar(100), Baz_NazwaBazy varchar(100));
create table cdn.Konfig (Kon_KonID serial primary key, Kon_Numer int, Kon_Wartosc varchar(255));
-- VAT rates: characters 1-4 the rate, character 7 the kind (2 rate, 1 zw, 4 np), ending in PL.
insert into cdn.Konfig (Kon_Numer, Kon_Wartosc) values
  (301, '23.0  2 PL'), (301, ' 8.0  2 PL'), (301, ' 5.0  2 PL'), (301, ' 0.0  2 PL'), (301, ' 0.0  1 PL'), (301, ' 0.0  4 PL');
