Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' Analyses (Analizy1.aspx) and quarterly bonuses (Analizy2.aspx). Years 2041-2043.
Public Class AnalizyTests

    ''' <summary>
    ''' Salon codes extend their region's code, so GDA and SZC both lie under region PN; the
    ''' constants fill the JK_Pe region and salon columns and the region dropdown.
    ''' </summary>
    Private Const PN As String = "F/SIEC/PN/", GDA As String = "F/SIEC/PN/GDA/", SZC As String = "F/SIEC/PN/SZC/"

    ''' <summary>A bonus (typ 1) or deduction (typ 2) saved the way Wprowadzanie.aspx saves it.</summary>
    Friend Shared Sub Wpis(typ As Integer, data As String, wartosc As Integer, osoba As Integer, region As String, salon As String)
        ' data must be a yyyy-MM-dd text: its first four characters give the year written into
        ' Pe_ZaOkres, which reads Styczeń of that year whatever the month, and Pe_Powod and
        ' Pe_Operator are always 1.
        Baza.Tabela("INSERT INTO JK_Pe (Pe_Typ, Pe_Powod, Pe_Data, Pe_Wartosc, Pe_Osoba, Pe_Opis, Pe_Operator, Pe_ZaOkres, Pe_Region, Pe_Salon, Pe_DateTime) " &
                    "VALUES (" & typ & ", 1, '" & data & "', " & wartosc & ", " & osoba & ", N'test', 1, N'Styczeń " & data.Substring(0, 4) & "', N'" & region & "', N'" & salon & "', getdate())")
    End Sub

    Friend Shared Sub Wyczysc(rok As Integer)
        ' Removes every row of the year from the four tables the pages read and write, so each
        ' test starts from a known state; the export tests call this too.
        Baza.Tabela("DELETE FROM JK_Pe WHERE YEAR(Pe_Data) = " & rok)
        Baza.Tabela("DELETE FROM JK_Pr WHERE Pr_Rok = " & rok)
        Baza.Tabela("DELETE FROM JK_Zs WHERE Zs_Rok = " & rok)
        Baza.Tabela("DELETE FROM JK_Pbo WHERE Pbo_Rok = " & rok)
    End Sub

    ''' <summary>Signs in as the administrator and opens a page through a master button, for region PN and the year.</summary>
    Friend Shared Function Otworz(przycisk As String, rok As Integer, Optional region As String = PN) As Przegladarka
        Dim p As New Przegladarka()
        p.Zaloguj("ADMIN", "Admin#2026")
        p.Kliknij(przycisk)
        ' Each change is its own postback, region before year; passing Nothing for region leaves
        ' the region the page chose.
        If region IsNot Nothing Then p.Zdarzenie("DropDownList_Region", "", "DropDownList_Region", region)
        p.Zdarzenie("TextBox_Rok", "", "TextBox_Rok", rok.ToString())
        Return p
    End Function

    ''' <summary>The points of a chart as "x=y;x=y" (from the stand-in's table of x and y).</summary>
    Private Shared Function Wykres(p As Przegladarka, nr As Integer) As String
        ' The closing quote after the number keeps 1 from matching _Chart10; each x/y cell pair
        ' becomes x=y with x HTML-decoded, so points P004→25 and P006→10 give P004=25;P006=10, and
        ' a missing or empty chart gives an empty string.
        Dim t = Regex.Match(p.Html, "<table id=""[^""]*_Chart" & nr & """[^>]*>(.*?)</table>", RegexOptions.Singleline).Groups(1).Value
        Return String.Join(";", Regex.Matches(t, "<td>(.*?)</td><td[^>]*>(.*?)</td>").Cast(Of Match).Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value) & "=" & m.Groups(2).Value))
    End Function

    ''' <summary>The name prefix (…$ctlNN$) of the grid row of a person.</summary>
    Private Shared Function Wiersz(p As Przegladarka, osoba As String) As String
        ' Returns the input name up to and including its last $, so callers append TextBox1,
        ' TextBox2 and so on; it is empty when the person has no row.
        Return Regex.Match(p.Html, ">" & Regex.Escape(osoba) & "</span>\s*<input[^>]*name=""([^""]*\$)TextBox1""").Groups(1).Value
    End Function

    <Fact>
    Public Sub Analizy_pokazuja_punkty_i_liczby_na_osobe_dla_regionu_i_salonu()
        Wyczysc(2041)
        Wpis(1, "2041-01-10", 10, 4, PN, GDA) : Wpis(1, "2041-02-11", 15, 4, PN, GDA) : Wpis(1, "2041-03-12", 10, 6, PN, SZC)
        Wpis(2, "2041-01-20", 50, 5, PN, GDA) : Wpis(1, "2041-04-02", 99, 6, PN, SZC)
        Dim p = Otworz("Button_Analizy", 2041)
        Assert.EndsWith("/Analizy1.aspx", p.Url)
        ' Chart 1 sums bonuses per person and chart 2 counts them: P004 has 10+15=25 in two
        ' entries, P006 10 in one, and P006's April entry of 99 is expected to stay out under the
        ' page's default settings.
        Assert.Equal("P004=25;P006=10", Wykres(p, 1))
        Assert.Equal("P004=2;P006=1", Wykres(p, 2))
        ' Charts 3 and 4 sum and count deductions (typ 2) the same way, so P005 appears only
        ' there.
        Assert.Equal("P005=50", Wykres(p, 3))
        Assert.Equal("P005=1", Wykres(p, 4))
        Assert.Contains("color:Red", Regex.Match(p.Html, "_Chart3"".*?</table>", RegexOptions.Singleline).Value)

        p.Zdarzenie("CheckBox1", "", "CheckBox1", "on")
        Assert.Equal("[P004] Kamińska Joanna=25;[P006] Zielińska Magdalena=10", Wykres(p, 1))
        p.Zdarzenie("CheckBox2", "", "CheckBox2", "on")
        Assert.Matches("_Chart1"" style=""width:1500px", p.Html)

        ' Salon range with SZC leaves only P006's bonus, and chart 3 turns empty because the one
        ' deduction was booked in GDA.
        p.Zdarzenie("ctl00$ContentPlaceHolder1$RadioButton2", "", "Zakres", "RadioButton2")
        p.Zdarzenie("DropDownList_Salon", "", "DropDownList_Salon", SZC)
        Assert.Equal("[P006] Zielińska Magdalena=10", Wykres(p, 1))
        Assert.Equal("", Wykres(p, 3))
    End Sub

    <Fact>
    Public Sub Analizy_po_zmianie_regionu_w_trybie_salonu_pokazuja_wszystkie_salony_nowego_regionu()
        Wyczysc(2041)
        Wpis(1, "2041-01-10", 10, 4, PN, GDA)
        Dim p = Otworz("Button_Analizy", 2041, "F/SIEC/PD/")
        p.Zdarzenie("ctl00$ContentPlaceHolder1$RadioButton2", "", "Zakres", "RadioButton2")
        ' No PN salon was ever picked, yet GDA's entry is counted after the region change, so all
        ' salons of the new region are shown.
        p.Zdarzenie("DropDownList_Region", "", "DropDownList_Region", PN)
        Assert.Equal("P004=10", Wykres(p, 1))
    End Sub

    <Fact>
    Public Sub Premie_pokazuja_srodki_i_zapisuja_kwote_opis_i_znaczniki_w_JK_Pr()
        Wyczysc(2042)
        For m As Integer = 1 To 3
            ' Three months of base 1000 and non-standard 200 for GDA: the page should show 3 000
            ' and 600, the 50 deduction, and their sum 3 650 in Label5, thousands split by a
            ' space.
            Baza.Tabela("INSERT INTO JK_Zs (Zs_Salon, Zs_Rok, Zs_Miesiac, Zs_Bazowa, Zs_Niestandardowe) VALUES ('" & GDA & "', 2042, " & m & ", 1000, 200)")
        Next
        Wpis(1, "2042-01-10", 10, 4, PN, GDA) : Wpis(2, "2042-01-20", 50, 5, PN, GDA)
        Dim p = Otworz("Button_Premie", 2042)
        Assert.EndsWith("/Analizy2.aspx", p.Url)
        Assert.Equal("3 000", p.Tekst("Label2").Trim())
        Assert.Equal("600", p.Tekst("Label6").Trim())
        Assert.Equal("50", p.Tekst("Label_Z_Potracenia").Trim())
        Assert.Equal("3 650", p.Tekst("Label5").Trim())
        Assert.Equal("P004=10", Wykres(p, 1))
        Assert.Equal("P005=50", Wykres(p, 3))

        Dim w = Wiersz(p, "P004")
        ' The row's fields go under the prefix found above; CheckBox1 on is read back as Pr_Zatw
        ' True, and the row is expected in quarter 1.
        p.Kliknij("Button_Zapisz_Zasilenie", w & "TextBox1", "150", w & "TextBox2", "Za styczeń – ósemka", w & "CheckBox1", "on", w & "TextBox3", "uwaga")
        Dim pr = Baza.Tabela("SELECT Pr_Kwartal, Pr_Kwota, Pr_Opis, Pr_Zatw, Pr_Wys, Pr_Odrzucone, Pr_Uwagi FROM JK_Pr WHERE Pr_Rok = 2042 AND Pr_Osoba = 4 AND Pr_Region = '" & PN & "'")
        Assert.Equal(1, pr.Rows.Count)
        ' Decimals are printed with format 0 so the stored scale does not change the text.
        Assert.Equal("1|150|Za styczeń – ósemka|True|False|False|uwaga", String.Join("|", pr.Rows(0).ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0"), v.ToString()))))
        Assert.Equal("150", p.Tekst("Label_B_wykozystany").Trim())
        ' The available amount drops by the saved bonus: 3 650 − 150 = 3 500.
        Assert.Equal("3 500", p.Tekst("Label_B_dostepny1").Trim())
        w = Wiersz(p, "P004")
        Assert.Matches("value=""Za styczeń – ósemka"" name=""[^""]*" & Regex.Escape(w) & "TextBox2""", p.Html)

        ' the second save updates the row; an emptied description comes back empty, not as &nbsp;
        p.Kliknij("Button_Zapisz_Zasilenie", w & "TextBox1", "200", w & "CheckBox1", Nothing, w & "TextBox2", "")
        ' A second insert would make the sum 350, so 200 shows the row was updated; with the
        ' approval cleared the 200 moves to the NZ label.
        Assert.Equal("200|", String.Join("|", Baza.Tabela("SELECT SUM(Pr_Kwota), MAX(Pr_Opis) FROM JK_Pr WHERE Pr_Rok = 2042 AND Pr_Osoba = 4").Rows(0).ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0"), v.ToString()))))
        Assert.DoesNotContain("nbsp", p.Html)
        Assert.Equal("200", p.Tekst("Label_B_wykozystany_NZ").Trim())

        ' Option 1 of the person filter hides P004's row; ticking person 5 and refreshing brings
        ' back only P005.
        p.Zdarzenie("RadioButtonList_Osoby", "", "RadioButtonList_Osoby", "1")
        Assert.Equal("", Wiersz(p, "P004"))
        Dim pole = Regex.Match(p.Html, "name=""([^""]*CheckBoxList_Wybrane_Osoby\$\d+)"" value=""5""").Groups(1).Value
        p.Kliknij("Button_Odswiez_Zasilenie", pole, "5")
        Assert.Equal("", Wiersz(p, "P004"))
        Assert.NotEqual("", Wiersz(p, "P005"))
    End Sub

    <Fact>
    Public Sub Premie_w_drugim_kwartale_pokazuja_osobe_raz_i_zapisana_kwote_z_powrotem()
        Wyczysc(2042)
        Wpis(1, "2042-04-10", 10, 6, PN, SZC) : Wpis(1, "2042-05-11", 15, 6, PN, SZC)
        Dim p = Otworz("Button_Premie", 2042)
        p.Zdarzenie("DropDownList_Kwartal", "", "DropDownList_Kwartal", "2")
        ' Two entries in two months of quarter 2 must still give one P006 row.
        Assert.Single(Regex.Matches(p.Html, ">P006</span>"))
        Dim w = Wiersz(p, "P006")
        p.Kliknij("Button_Zapisz_Zasilenie", w & "TextBox1", "77", w & "TextBox2", "sześć", w & "CheckBox1", "on")
        ' After the save the text box shows the stored 77 as 77.00 and the used amount becomes 77.
        Assert.Equal("2|77", String.Join("|", Baza.Tabela("SELECT Pr_Kwartal, Pr_Kwota FROM JK_Pr WHERE Pr_Rok = 2042").Rows(0).ItemArray.Select(Function(v) CDec(v).ToString("0"))))
        Assert.Matches("value=""77.00"" name=""[^""]*" & Regex.Escape(Wiersz(p, "P006")) & "TextBox1""", p.Html)
        Assert.Equal("77", p.Tekst("Label_B_wykozystany").Trim())

        ' an amount that is no number is not saved, and the page says so
        Assert.Equal("", Dane.Komunikat(p.Html, "CustomValidator_Zapis"))
        ' The message was checked empty first, so the text after posting 7x comes from this save.
        p.Kliknij("Button_Zapisz_Zasilenie", Wiersz(p, "P006") & "TextBox1", "7x")
        Assert.Equal("Nie wszystkie wiersze zostały zapisane - sprawdź kwoty!", Dane.Komunikat(p.Html, "CustomValidator_Zapis"))
    End Sub

    <Fact>
    Public Sub Premie_przy_pierwszym_wejsciu_licza_kwartal_z_przegladu()
        Wyczysc(2043)
        Wpis(1, "2043-05-10", 10, 4, PN, GDA) : Wpis(2, "2043-05-20", 70, 5, PN, GDA)
        Dim p As New Przegladarka()
        p.Zaloguj("ADMIN", "Admin#2026")
        ' The quarter is chosen on the landing page by its text, its value read from the markup;
        ' these choices must carry over to Analizy2, giving quarter 2 selected and May's deduction
        ' of 70.
        Dim drugi = Regex.Match(p.Html, "<option[^>]*value=""([^""]*)"">II kwartał").Groups(1).Value
        p.Zdarzenie("DropDownList_Kwartal", "", "DropDownList_Kwartal", drugi)
        p.Zdarzenie("DropDownList_Region", "", "DropDownList_Region", PN)
        p.Zdarzenie("TextBox_Rok", "", "TextBox_Rok", "2043")
        p.Kliknij("Button_Premie")
        Assert.Matches("<option selected=""selected"" value=""2"">II kwartał", p.Html)
        Assert.Equal("70", p.Tekst("Label_Z_Potracenia").Trim())
        Assert.Equal("P004=10", Wykres(p, 1))
    End Sub

End Class
