-- Seed zastępczego SQL Servera (TDS nad SQLite) projektu JK_WWW_Pulpit_Premiowy: wspólna tabela operatorów JK_Operatorzy
-- w bazie WWW. Tabele JK_Zs, JK_Pe, JK_PPr, JK_PPo, JK_Pbo, JK_Pr i widok View_Blokady zakłada program (Tabele_SQL, Funkcje_SQL).
-- ParamT_1: typ (4 administrator, 3 kontrolny, 2 oceniający, 1 oceniany); ParamT_4: osoba; ParamT_8: PRI_PraId osoby;
-- Param_1: zablokowany; Param_9: przycisk eksportu do Optimy. Hasło: SHA1 (UTF-8, wielkie litery hex) albo starsza postać JK_Kr.
CREATE TABLE JK_Operatorzy (ID INTEGER PRIMARY KEY AUTOINCREMENT, Aplikacja nvarchar(100) COLLATE NOCASE,
  Operator nvarchar(50) COLLATE NOCASE, Haslo nvarchar(100) COLLATE NOCASE, Param_1 bit DEFAULT 0, Param_9 bit DEFAULT 0,
  ParamT_1 nvarchar(50) COLLATE NOCASE, ParamT_2 nvarchar(100) COLLATE NOCASE, ParamT_3 nvarchar(100) COLLATE NOCASE,
  ParamT_4 nvarchar(200) COLLATE NOCASE, ParamT_5 nvarchar(100) COLLATE NOCASE, ParamT_6 nvarchar(200) COLLATE NOCASE,
  ParamT_7 nvarchar(100) COLLATE NOCASE, ParamT_8 nvarchar(50) COLLATE NOCASE);
INSERT INTO JK_Operatorzy (Aplikacja, Operator, Haslo, Param_1, Param_9, ParamT_1, ParamT_4, ParamT_5, ParamT_6, ParamT_8) VALUES
 ('JK_WWW_Pulpit_Premiowy', 'ADMIN', 'B615B187A2759A4603FF352D5EE4060FB5D28DCE', 0, 1, '4', '[P001] Nowak Anna', '', '', '1'),
 ('JK_WWW_Pulpit_Premiowy', 'KIEROWNIK', '975&lxfxV', 0, 0, '2', '[P002] Wiśniewski Marek', '', '', '2'),
 ('JK_WWW_Pulpit_Premiowy', 'ZABLOKOWANY', '12A0D4BE9C55A5EC92F7EF739E3627ACD3E98FA3', 1, 0, '2', '[P003] Kowalczyk Ewa', '', '', '3');
