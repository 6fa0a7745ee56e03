-- Seed zastępczego SQL Servera (TDS nad SQLite) projektu JK_WWW_Pulpit_Premiowy: baza firmowa (CDN_WWW_PP, schemat CDN)
-- tak, jak program ją zastaje. Dialekt SQLite; przedrostki katalogu i schematu stand-in pomija.
CREATE TABLE Centra (CNT_CntId INTEGER PRIMARY KEY, CNT_ParentId int, CNT_Poziom int, CNT_Kod nvarchar(20) COLLATE NOCASE,
  CNT_Nazwa nvarchar(100) COLLATE NOCASE, CNT_AdresWezla nvarchar(200) COLLATE NOCASE);
INSERT INTO Centra VALUES
 (1, NULL, 1, 'FIRMA', 'Salony Pulpit Sp. z o.o.', 'F/'),
 (2, 1, 2, 'SIEC', 'Sieć salonów', 'F/SIEC/'),
 (3, 2, 3, 'PN', 'Region Północ', 'F/SIEC/PN/'),
 (4, 2, 3, 'PD', 'Region Południe', 'F/SIEC/PD/'),
 (5, 3, 4, 'GDA', 'Salon Gdańsk Oliwa', 'F/SIEC/PN/GDA/'),
 (6, 3, 4, 'SZC', 'Salon Szczecin Centrum', 'F/SIEC/PN/SZC/'),
 (7, 3, 4, 'OLS', 'Salon Olsztyn', 'F/SIEC/PN/OLS/'),
 (8, 4, 4, 'KRK', 'Salon Kraków Rynek', 'F/SIEC/PD/KRK/'),
 (9, 4, 4, 'KAT', 'Salon Katowice', 'F/SIEC/PD/KAT/');

CREATE TABLE Pracidx (PRI_PraId INTEGER PRIMARY KEY, PRI_Typ int, PRI_Kod nvarchar(20) COLLATE NOCASE,
  PRI_Nazwisko nvarchar(60) COLLATE NOCASE, PRI_Imie1 nvarchar(40) COLLATE NOCASE);
CREATE TABLE PracEtaty (PRE_EtaId INTEGER PRIMARY KEY, PRE_PraId int, PRE_CntId int, PRE_Kod nvarchar(20) COLLATE NOCASE,
  PRE_Nazwisko nvarchar(60) COLLATE NOCASE, PRE_Imie1 nvarchar(40) COLLATE NOCASE, PRE_DataOd datetime, PRE_DataDo datetime,
  PRE_ZatrudnionyOd datetime, PRE_ZatrudnionyDo datetime);
CREATE TEMP TABLE o (id int, cnt int, kod text, nazwisko text, imie text, od text);
INSERT INTO o VALUES
 (1, 2, 'P001', 'Nowak', 'Anna', '2015-03-01'),
 (2, 3, 'P002', 'Wiśniewski', 'Marek', '2016-09-01'),
 (3, 5, 'P003', 'Kowalczyk', 'Ewa', '2019-02-01'),
 (4, 5, 'P004', 'Kamińska', 'Joanna', '2020-05-04'),
 (5, 5, 'P005', 'Lewandowski', 'Piotr', '2021-01-04'),
 (6, 6, 'P006', 'Zielińska', 'Magdalena', '2018-10-01'),
 (7, 6, 'P007', 'Szymański', 'Tomasz', '2022-03-01'),
 (8, 7, 'P008', 'Woźniak', 'Katarzyna', '2017-06-01'),
 (9, 7, 'P009', 'Dąbrowski', 'Paweł', '2023-02-01'),
 (10, 4, 'P010', 'Kozłowski', 'Jan', '2014-01-02'),
 (11, 8, 'P011', 'Jankowska', 'Monika', '2019-11-04'),
 (12, 8, 'P012', 'Mazur', 'Krzysztof', '2021-07-01'),
 (13, 9, 'P013', 'Krawczyk', 'Aleksandra', '2020-02-03'),
 (14, 9, 'P014', 'Piotrowski', 'Michał', '2022-09-01'),
 (15, 9, 'P015', 'Grabowska', 'Natalia', '2024-04-02');
INSERT INTO Pracidx SELECT id, 1, kod, nazwisko, imie FROM o;
INSERT INTO PracEtaty SELECT id, id, cnt, kod, nazwisko, imie, od || ' 00:00:00', '2999-12-31 00:00:00', od || ' 00:00:00', NULL FROM o;
DROP TABLE o;

-- kierownicy: P002 (też operator KIEROWNIK o ID 2) prowadzi salony regionu Północ, P010 salony regionu Południe
CREATE TABLE CentraKierownicy (CNK_CnkId INTEGER PRIMARY KEY, CNK_CntId int, CNK_PraId int);
INSERT INTO CentraKierownicy (CNK_CntId, CNK_PraId) VALUES (5, 2), (6, 2), (7, 2), (8, 10), (9, 10);

CREATE TABLE TypWyplata (TWP_TwpId INTEGER PRIMARY KEY, TWP_Nazwa nvarchar(100) COLLATE NOCASE);
INSERT INTO TypWyplata VALUES (1, 'Wynagrodzenie zasadnicze'), (101, 'PPo'), (102, 'PPr');

CREATE TABLE Dodatki (DOD_DodId INTEGER PRIMARY KEY AUTOINCREMENT, DOD_PraId int, DOD_Nazwa nvarchar(100) COLLATE NOCASE,
  DOD_RdzId int, DOD_Rodzaj int);
CREATE TABLE DodatkiHist (DOH_DohId INTEGER PRIMARY KEY AUTOINCREMENT, DOH_DodId int, DOH_TwpId int,
  DOH_ListaPlacSymbol nvarchar(20) COLLATE NOCASE, DOH_Nazwa nvarchar(100) COLLATE NOCASE, DOH_OkresOd datetime, DOH_OkresDo datetime,
  DOH_WaznyOd datetime, DOH_WaznyDo datetime, DOH_Wartosc1 decimal(18,2), DOH_Wartosc2 decimal(18,2),
  DOH_PozyczkaNr nvarchar(50) COLLATE NOCASE, DOH_Opis nvarchar(500) COLLATE NOCASE, DOH_OpeZalId int, DOH_StaZalId int,
  DOH_TS_Zal datetime, DOH_OpeModId int, DOH_StaModId int, DOH_TS_Mod datetime);
