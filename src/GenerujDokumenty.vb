' Writes request entries to a log file per day, and creates the program's SQL Server tables and
' blocking view in the WWW database when they are missing. _writeFileLOG works out the caller's
' address from the request reached through the passed form object, then appends one entry while
' holding a shared lock. Tabele_SQL and Funkcje_SQL pass guarded DDL to Tabela_WykonajPolecenie.
' The view reads JK_Pe and JK_Pbo, so the tables must be created first.
Imports GarlaTo.Win.Messages
Imports System.IO

Module GenerujDokumenty
    ''' <summary>
    ''' Set to a new StreamWriter for each entry and closed right after, so no file stays open
    ''' between calls.
    ''' </summary>
    Public writeFileLOG as TextWriter
    Public _GarlaTo_WS_Optima as Object
    Private ReadOnly writeFileLOG_Zamek As New Object ' jeden wpis naraz: żądania dzielą writeFileLOG i plik dnia
    
    ''' <summary>
    ''' form is late-bound and must expose context.Request.ServerVariables; if reading it fails, the
    ''' address stays empty or partly built and the entry is still written.
    ''' </summary>
    Sub _writeFileLOG(ByVal _par As String, form As Object)

        Dim web_IP_Addr as String = ""
        Try
            Dim returnIP As String = form.context.Request.ServerVariables("HTTP_X_FORWARDED_FOR")

            If String.IsNullOrEmpty(returnIP) Then

                web_IP_Addr = form.context.Request.ServerVariables("REMOTE_ADDR")
            Else

                For Each ipi As String In returnIP.Split(New Char() {","c})
                    web_IP_Addr &= ipi & " # "
                Next
            End If
            
        Catch ex As Exception
        
            Dim myip as Object = 0        
        End Try
            
        SyncLock writeFileLOG_Zamek
            ' Opens the file in append mode. The date as yyyy_MM_dd is joined straight onto
            ' LOG_Path, so that setting must end with a path separator to name a file inside the
            ' folder.
            writeFileLOG = New StreamWriter(My.Settings.LOG_Path & Format(Now, "yyyy_MM_dd") & ".log", True)
            ' Each entry starts with an empty line; its fields are split by " ; ", and the
            ' timestamp carries milliseconds.
            writeFileLOG.WriteLine("")
            writeFileLOG.WriteLine(web_IP_Addr & " ; " & Format(Now, "yyyy-MM-dd HH:mm:ss:fff") & " ; " & _par )
            writeFileLOG.Flush()
            writeFileLOG.Close()
        End SyncLock

    End Sub

    ''' <summary>
    ''' Every statement checks OBJECT_ID first, so this can run at each start. A table that already
    ''' exists is left unchanged, so columns added here never reach it.
    ''' </summary>
    Sub Tabele_SQL()

        ' Tabele programu w bazie WWW; zakładane tylko, gdy ich brak
        Tabela_WykonajPolecenie("IF OBJECT_ID(N'JK_Zs', N'U') IS NULL CREATE TABLE JK_Zs (" &
                                "Zs_ID int IDENTITY(1,1) NOT NULL PRIMARY KEY, Zs_Salon nvarchar(100) NULL, Zs_Rok int NULL, Zs_Miesiac int NULL, " &
                                "Zs_Bazowa int NULL DEFAULT 0, Zs_Niestandardowe int NULL DEFAULT 0)", "WWW")

        ' Pe_Data gives the month that View_Blokady uses to find the matching JK_Pbo row, and only
        ' rows with Pe_Archiwalny 0 or NULL appear in that view.
        Tabela_WykonajPolecenie("IF OBJECT_ID(N'JK_Pe', N'U') IS NULL CREATE TABLE JK_Pe (" &
                                "Pe_ID int IDENTITY(1,1) NOT NULL PRIMARY KEY, Pe_Typ int NULL, Pe_Powod int NULL, Pe_Data datetime NULL, " &
                                "Pe_Wartosc int NULL, Pe_Osoba int NULL, Pe_Opis nvarchar(1000) NULL, Pe_Operator int NULL, Pe_ZaOkres nvarchar(50) NULL, " &
                                "Pe_Region nvarchar(100) NULL, Pe_Salon nvarchar(100) NULL, Pe_DateTime datetime NULL, Pe_Archiwalny bit NULL DEFAULT 0)", "WWW")

        Tabela_WykonajPolecenie("IF OBJECT_ID(N'JK_PPr', N'U') IS NULL CREATE TABLE JK_PPr (" &
                                "PPr_ID int IDENTITY(1,1) NOT NULL PRIMARY KEY, PPr_Powod nvarchar(200) NULL, PPr_Kiedy nvarchar(50) NULL, " &
                                "PPr_Wartosc int NULL DEFAULT 0, PPr_Salonow int NULL DEFAULT -1, PPr_Opis nvarchar(1000) NULL, PPr_Archiwalny bit NULL DEFAULT 0)", "WWW")

        Tabela_WykonajPolecenie("IF OBJECT_ID(N'JK_PPo', N'U') IS NULL CREATE TABLE JK_PPo (" &
                                "PPo_ID int IDENTITY(1,1) NOT NULL PRIMARY KEY, PPo_Powod nvarchar(200) NULL, PPo_Kiedy nvarchar(50) NULL, " &
                                "PPo_Wartosc int NULL DEFAULT 0, PPo_Opis nvarchar(1000) NULL, PPo_Archiwalny bit NULL DEFAULT 0)", "WWW")

        ' Blokady i eksport okresów: Pbo_Typ 1 = potrącenia, 2 = premie
        Tabela_WykonajPolecenie("IF OBJECT_ID(N'JK_Pbo', N'U') IS NULL CREATE TABLE JK_Pbo (" &
                                "Pbo_ID int IDENTITY(1,1) NOT NULL PRIMARY KEY, Pbo_Region nvarchar(100) NULL, Pbo_Salon nvarchar(100) NULL, " &
                                "Pbo_Rok int NULL, Pbo_Miesiac int NULL, Pbo_Typ int NULL, Pbo_Blokada bit NULL DEFAULT 0, Pbo_Eksport bit NULL DEFAULT 0)", "WWW")

        Tabela_WykonajPolecenie("IF OBJECT_ID(N'JK_Pr', N'U') IS NULL CREATE TABLE JK_Pr (" &
                                "Pr_ID int IDENTITY(1,1) NOT NULL PRIMARY KEY, Pr_Region nvarchar(100) NULL, Pr_Rok int NULL, Pr_Kwartal int NULL, " &
                                "Pr_Osoba int NULL, Pr_Kwota decimal(18,2) NULL DEFAULT 0, Pr_Opis nvarchar(1000) NULL, Pr_Zatw bit NULL DEFAULT 0, " &
                                "Pr_Wys bit NULL DEFAULT 0, Pr_Odrzucone bit NULL DEFAULT 0, Pr_Uwagi nvarchar(1000) NULL)", "WWW")

    End Sub
    ''' <summary>
    ''' CREATE VIEW must be alone in its batch, so it runs through EXEC with its inner quotes
    ''' doubled. It needs JK_Pe and JK_Pbo to exist. With MAX(Pbo_ID), the newest matching JK_Pbo
    ''' row sets Blokada and Eksport. The LEFT JOIN keeps periods with no match, which get NULL
    ''' there. An existing view is not altered.
    ''' </summary>
    Sub Funkcje_SQL()

        ' Widok blokad: wiersz na miesiąc, region, salon i rodzaj wpisów JK_Pe z ostatnim wierszem JK_Pbo, który go blokuje.
        ' Pe_Typ widoku = Pbo_Typ (1 potrącenia, 2 premie), odwrotnie niż JK_Pe.Pe_Typ (1 premia, 2 potrącenie).
        ' Region i Salon to adresy węzłów (CNT_AdresWezla), tak jak w JK_Pe i JK_Pbo.
        Tabela_WykonajPolecenie("IF OBJECT_ID(N'View_Blokady', N'V') IS NULL EXEC(N'CREATE VIEW View_Blokady AS " &
                                "SELECT DISTINCT FORMAT(Pe_Data, ''yyyy-MM'') AS rok_miesiac, Pe_Region AS Region, Pe_Salon AS Salon, 3 - Pe_Typ AS Pe_Typ, " &
                                "Pbo_Blokada AS Blokada, Pbo_Eksport AS Eksport, Pbo_ID, Pe_Region, Pe_Salon " &
                                "FROM JK_Pe LEFT OUTER JOIN JK_Pbo ON Pbo_ID = (SELECT MAX(Pbo_ID) FROM JK_Pbo WHERE Pbo_Region = Pe_Region AND Pbo_Salon = Pe_Salon " &
                                "AND Pbo_Rok = YEAR(Pe_Data) AND Pbo_Miesiac = MONTH(Pe_Data) AND Pbo_Typ = 3 - Pe_Typ) " &
                                "WHERE Pe_Typ IN (1, 2) AND ISNULL(Pe_Archiwalny, 0) = 0')", "WWW")

    End Sub

End Module
