Imports System.Data
Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

' Export to the payroll database (Eksport_OPT.aspx). Years 2044-2048, region PD.
Public Class Eksport_OPTTests

    Private Const PD As String = "F/SIEC/PD/", KRK As String = "F/SIEC/PD/KRK/", KAT As String = "F/SIEC/PD/KAT/"

    Private Shared Function Otworz() As Przegladarka
        Dim p As New Przegladarka()
        p.Zaloguj("ADMIN", "Admin#2026")
        p.Kliknij("Button_Eksport_OPT")
        p.Zdarzenie("CheckBox_Pokaz_Blokowanie_Okresow", "", "CheckBox_Pokaz_Blokowanie_Okresow", "on")
        Return p
    End Function

    ''' <summary>A month lock the way Knf.aspx writes it (Pbo_Typ 1: deductions).</summary>
    Private Shared Sub Blokada(salon As String, rok As Integer, miesiac As Integer)
        ' Writes a locked (Pbo_Blokada 1), not yet exported (Pbo_Eksport 0) month; only a locked
        ' month gets an E button in the tests below.
        Baza.Tabela("insert into JK_Pbo (Pbo_Region, Pbo_Salon, Pbo_Rok, Pbo_Miesiac, Pbo_Typ, Pbo_Blokada, Pbo_Eksport) values (N'" & PD & "',N'" & salon & "'," & rok & "," & miesiac & ",1,1,0)")
    End Sub

    ''' <summary>A JK_Pr row the way Analizy2.aspx inserts it.</summary>
    Private Shared Sub Premia(rok As Integer, kwartal As Integer, osoba As Integer, kwota As Integer, zatw As Integer)
        ' Pr_Wys and Pr_Odrzucone start at 0; zatw 1 marks the quarter approved, and only approved
        ' rows are expected to be sent.
        Baza.Tabela("INSERT INTO JK_Pr (Pr_Region, Pr_Rok, Pr_Kwartal, Pr_Osoba, Pr_Kwota, Pr_Opis, Pr_Zatw, Pr_Wys, Pr_Odrzucone, Pr_Uwagi) VALUES(N'" & PD & "'," & rok & "," & kwartal & "," & osoba & "," & kwota & ",N'',"  & zatw & ",0,0,N'')")
    End Sub

    Private Shared Sub Wyczysc(rok As Integer)
        AnalizyTests.Wyczysc(rok)
        ' Dodatki goes first because its rows are found through DodatkiHist; deleting the history
        ' first would empty the subquery and leave those rows behind.
        Baza.Tabela("DELETE FROM CDN.Dodatki WHERE DOD_DodId IN (SELECT DOH_DodId FROM CDN.DodatkiHist WHERE YEAR(DOH_WaznyOd) = " & rok & ")", Baza.FIRMA)
        Baza.Tabela("DELETE FROM CDN.DodatkiHist WHERE YEAR(DOH_WaznyOd) = " & rok, Baza.FIRMA)
    End Sub

    ''' <summary>Payroll additions of the year as "employee:name:from:to:value" sorted.</summary>
    Private Shared Function Dodatki(rok As Integer) As String
        ' Ordered by employee, then history ID, so one employee's additions keep the order they
        ' were written, e.g. 11's 50 before its 20.
        Dim t = Baza.Tabela("SELECT DOD_PraId, DOH_Nazwa, DOH_TwpId, DOH_WaznyOd, DOH_WaznyDo, DOH_Wartosc1 FROM CDN.Dodatki INNER JOIN CDN.DodatkiHist ON DOD_DodId = DOH_DodId WHERE YEAR(DOH_WaznyOd) = " & rok & " ORDER BY DOD_PraId, DOH_DohId", Baza.FIRMA)
        Return String.Join(";", t.Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & r(1) & ":" & r(2) & ":" & CDate(r(3)).ToString("yyyy-MM-dd") & ":" & CDate(r(4)).ToString("yyyy-MM-dd") & ":" & CDec(r(5)).ToString("0")))
    End Function

    ''' <summary>The full name of the button (E or P) in the grid row whose first cells are komorki.</summary>
    Private Shared Function Przycisk(p As Przegladarka, komorki As String, polecenie As String) As String
        ' Scans lazily from the given cells, across lines but never past a </tr>, to the first
        ' input whose value is the command, and returns its name; empty when the row or button is
        ' missing.
        Return Regex.Match(p.Html, Regex.Escape(komorki) & "(?:(?!</tr>).)*?name=""([^""]*)"" value=""" & polecenie & """", RegexOptions.Singleline).Groups(1).Value
    End Function

    ' The day's log files under LOG_Path (run/log/ of the checkout): what was written since the last call.
    Private ReadOnly dlugosci As New Dictionary(Of String, Long)
    Private Function NowyLog() As String
        Dim d = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs from the output folder to one holding both run/log and start.sh; trimming the
        ' trailing slash makes GetDirectoryName return the parent.
        Do Until Directory.Exists(Path.Combine(d, "run", "log")) AndAlso File.Exists(Path.Combine(d, "start.sh"))
            d = Path.GetDirectoryName(d.TrimEnd("/"c))
        Loop
        Dim tekst = ""
        For Each f In Directory.GetFiles(Path.Combine(d, "run", "log"), "*.log")
            Dim dane = File.ReadAllBytes(f)
            Dim od = If(dlugosci.ContainsKey(f), dlugosci(f), 0L)
            ' Only bytes past the remembered length are decoded: a file grown from 1 200 to 1 500
            ' bytes yields its last 300, one that did not grow yields nothing.
            If dane.Length > od Then tekst &= Text.Encoding.UTF8.GetString(dane, CInt(od), CInt(dane.Length - od))
            dlugosci(f) = dane.Length
        Next
        Return tekst
    End Function

    <Fact>
    Public Sub Eksport_zablokowanego_miesiaca_zapisuje_dodatki_PPo_oznacza_go_i_pisze_log()
        Wyczysc(2044)
        ' Only deductions are exported, each as its own PPo addition over January: employee 11
        ' gets 50 and 20, employee 12 gets 30, and the bonus of 10 is left out.
        AnalizyTests.Wpis(2, "2044-01-10", 50, 11, PD, KRK) : AnalizyTests.Wpis(2, "2044-01-20", 30, 12, PD, KRK) : AnalizyTests.Wpis(1, "2044-01-11", 10, 11, PD, KRK)
        AnalizyTests.Wpis(2, "2044-01-25", 20, 11, PD, KRK)
        Blokada(KRK, 2044, 1)
        Dim p = Otworz()
        Dim e = Przycisk(p, "<td>2044-01</td><td>" & PD & "</td><td>" & KRK & "</td>", "E")
        Assert.NotEqual("", e)
        NowyLog()
        p.Zdarzenie(e, "")
        Dim wyeksportowane = "11:PPo:101:2044-01-01:2044-01-31:50;11:PPo:101:2044-01-01:2044-01-31:20;12:PPo:101:2044-01-01:2044-01-31:30"
        Assert.Equal(wyeksportowane, Dodatki(2044))
        Assert.Equal(True, Baza.Wartosc("SELECT Pbo_Eksport FROM JK_Pbo WHERE Pbo_Rok = 2044"))
        Dim log = NowyLog()
        ' Start, status and end lines must come in this order; (.|\n) lets the gaps span lines.
        Assert.Matches("START Eksportu do OPT => Region=F/SIEC/PD/ Salon=F/SIEC/PD/KRK/ Rok i miesiąc=2044-01(.|\n)*Status Eksportu do OPT => wykonano(.|\n)*KONIEC Eksportu do OPT => Region=F/SIEC/PD/ Salon=F/SIEC/PD/KRK/", log)
        Assert.DoesNotContain("<td>2044-01</td>", p.Html)

        ' exported months are listed under "exported", where "P" runs the export again without marking
        ' and without writing the additions already in the payroll a second time
        p.Zdarzenie("RadioButtonList_PPo", "", "RadioButtonList_PPo", "1")
        Dim pr = Przycisk(p, "<td>2044-01</td><td>" & PD & "</td><td>" & KRK & "</td>", "P")
        Assert.Equal("", Przycisk(p, "<td>2044-01</td><td>" & PD & "</td><td>" & KRK & "</td>", "E"))
        p.Zdarzenie(pr, "")
        Assert.Equal(wyeksportowane, Dodatki(2044))
        ' One JK_Pbo row for the year shows the rerun added no lock.
        Assert.Equal(1, CInt(Baza.Wartosc("SELECT COUNT(*) FROM JK_Pbo WHERE Pbo_Rok = 2044")))
    End Sub

    <Fact>
    Public Sub Eksportuj_wszystkie_wysyla_zatwierdzone_kwartaly_regionow_jako_PPr()
        Wyczysc(2045)
        ' Quarter 3 is not approved, so it has no E button and stays unsent; quarter 2 is written
        ' as PPr over June, its last month.
        Premia(2045, 2, 11, 300, 1) : Premia(2045, 2, 12, 200, 1) : Premia(2045, 3, 13, 100, 0)
        Dim p = Otworz()
        Assert.NotEqual("", Przycisk(p, "<td>2045 - 2</td>", "E"))
        Assert.Equal("", Przycisk(p, "<td>2045 - 3</td>", "E"))
        p.Kliknij("Button_Blokowanie_PPr_Zablokuj_Wszystkie")
        Assert.Equal("11:PPr:102:2045-06-01:2045-06-30:300;12:PPr:102:2045-06-01:2045-06-30:200", Dodatki(2045))
        Assert.Equal("2|0", Baza.Wartosc("SELECT COUNT(*) FROM JK_Pr WHERE Pr_Rok = 2045 AND Pr_Wys = 1") & "|" & Baza.Wartosc("SELECT COUNT(*) FROM JK_Pr WHERE Pr_Rok = 2045 AND Pr_Kwartal = 3 AND Pr_Wys = 1"))
        Assert.DoesNotContain("<td>2045 - 2</td>", p.Html)
        p.Zdarzenie("RadioButtonList_PPr", "", "RadioButtonList_PPr", "1")
        p.Zdarzenie(Przycisk(p, "<td>2045 - 2</td>", "P"), "")
        Assert.Equal("11:PPr:102:2045-06-01:2045-06-30:300;12:PPr:102:2045-06-01:2045-06-30:200", Dodatki(2045))
    End Sub

    <Fact>
    Public Sub Eksport_kwartalu_z_pominietym_pracownikiem_nie_oznacza_go_jako_wyslanego()
        Wyczysc(2048)
        ' Employee 99 gets no addition while 11 gets 300 over March, and with one row skipped
        ' neither row is marked sent.
        Premia(2048, 1, 99, 100, 1) : Premia(2048, 1, 11, 300, 1)
        Dim p = Otworz()
        p.Zdarzenie(Przycisk(p, "<td>2048 - 1</td>", "E"), "")
        Assert.Equal("11:PPr:102:2048-03-01:2048-03-31:300", Dodatki(2048))
        Assert.Equal(0, CInt(Baza.Wartosc("SELECT COUNT(*) FROM JK_Pr WHERE Pr_Rok = 2048 AND Pr_Wys = 1")))
    End Sub

    <Fact>
    Public Sub Zablokuj_wszystkie_blokuje_niezablokowane_miesiace_salonow()
        Wyczysc(2046)
        AnalizyTests.Wpis(2, "2046-03-10", 40, 13, PD, KAT)
        ' Lock-all also locks other tests' open months, so the open rows and the highest ID are
        ' recorded for the Finally block to undo.
        Dim otwarte = Baza.Tabela("SELECT Pbo_ID FROM JK_Pbo WHERE Pbo_Blokada = 0").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToList()
        Dim ostatni = CInt(If(Baza.Wartosc("SELECT MAX(Pbo_ID) FROM JK_Pbo"), 0))
        Dim p = Otworz()
        ' KAT's March has no lock and so no E button until lock-all writes one locked, unexported
        ' row of type 1 for it.
        Assert.Equal("", Przycisk(p, "<td>2046-03</td><td>" & PD & "</td><td>" & KAT & "</td>", "E"))
        Try
            p.Kliknij("Button_Blokowanie_PPo_Zablokuj_Wszystkie")
            Assert.Equal("1|1|3|True|False", String.Join("|", Baza.Tabela("SELECT COUNT(*), Pbo_Typ, Pbo_Miesiac, Pbo_Blokada, Pbo_Eksport FROM JK_Pbo WHERE Pbo_Rok = 2046 AND Pbo_Salon = '" & KAT & "' GROUP BY Pbo_Typ, Pbo_Miesiac, Pbo_Blokada, Pbo_Eksport").Rows(0).ItemArray))
            Assert.NotEqual("", Przycisk(p, "<td>2046-03</td><td>" & PD & "</td><td>" & KAT & "</td>", "E"))
        Finally
            ' other tests' months locked by the button are opened again
            Baza.Tabela("DELETE FROM JK_Pbo WHERE Pbo_ID > " & ostatni & " AND Pbo_Rok <> 2046")
            ' Skipped when nothing was open, since an empty IN list is not valid SQL.
            If otwarte.Count > 0 Then Baza.Tabela("UPDATE JK_Pbo SET Pbo_Blokada = 0 WHERE Pbo_ID IN (" & String.Join(",", otwarte) & ")")
        End Try
    End Sub

    <Fact>
    Public Sub Bez_rodzaju_wyplaty_eksport_nic_nie_zapisuje_i_loguje_powod()
        Wyczysc(2047)
        AnalizyTests.Wpis(2, "2047-01-10", 50, 11, PD, KRK)
        Blokada(KRK, 2047, 1)
        Premia(2047, 1, 11, 300, 1)
        Dim p = Otworz()
        NowyLog()
        ' Renamed PPo and PPr payroll types make both exports miss them; Finally restores the
        ' names even if a postback throws, as every test shares this table.
        Baza.Tabela("UPDATE CDN.TypWyplata SET TWP_Nazwa = TWP_Nazwa + '-test' WHERE TWP_Nazwa IN ('PPo', 'PPr')", Baza.FIRMA)
        Try
            p.Zdarzenie(Przycisk(p, "<td>2047 - 1</td>", "E"), "")
            p.Zdarzenie(Przycisk(p, "<td>2047-01</td><td>" & PD & "</td><td>" & KRK & "</td>", "E"), "")
        Finally
            Baza.Tabela("UPDATE CDN.TypWyplata SET TWP_Nazwa = REPLACE(TWP_Nazwa, '-test', '') WHERE TWP_Nazwa LIKE '%-test'", Baza.FIRMA)
        End Try
        ' Neither export writes additions or sets its sent flag, and the log names each missing
        ' type.
        Assert.Equal("", Dodatki(2047))
        Assert.Equal(False, Baza.Wartosc("SELECT Pr_Wys FROM JK_Pr WHERE Pr_Rok = 2047"))
        Assert.Equal(False, Baza.Wartosc("SELECT Pbo_Eksport FROM JK_Pbo WHERE Pbo_Rok = 2047"))
        Dim log = NowyLog()
        Assert.Contains("brak dodatku : PPr", log)
        Assert.Contains("brak dodatku : PPo", log)
    End Sub

End Class
