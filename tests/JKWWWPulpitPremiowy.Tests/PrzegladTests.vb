Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' The overview of bonuses and deductions, shop funding (years 2031-2034; region PD of ADMIN).
Public Class PrzegladTests

    ''' <summary>
    ''' Checks the overview page for bonuses, deductions and shop funding, and the entry page it
    ''' opens. Each test clears its own year and inserts JK_Pe or JK_Zs rows. It opens the page
    ''' through Dane.Przeglad, then compares grid cells, labels and the database. Pole and Zs locate
    ''' funding rows by shop code and month. The Dane module is shared with WprowadzanieTests: it
    ''' gets or creates reasons, writes entries and parses grids, validator texts and selected
    ''' drop-down values from raw HTML.
    ''' </summary>
    <Fact>
    Public Sub Listy_premii_i_potracen_z_sumami_sortowaniem_filtrem_osoby_opisem_i_E()
        Baza.Tabela("DELETE FROM JK_Pe WHERE YEAR(Pe_Data) = 2031")
        Dim pr = Dane.PowodPPr("T4 Obsługa klienta"), po = Dane.PowodPPo("T4 Spóźnienie")
        Dane.Wpis(1, pr, "2031-04-10", 10, 12, "Premia Mazur", Dane.KRK)
        Dane.Wpis(1, pr, "2031-05-10", 30, 13, "Premia Krawczyk", Dane.KAT)
        Dane.Wpis(2, po, "2031-06-01", 25, 12, "Potrącenie Mazur", Dane.KRK)
        ' Quarter 2 covers the April, May and June entries.
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2031, 2, "CheckBox_Pokaz_PPr", "CheckBox_Pokaz_PPo")

        Dim ppr = Dane.Wiersze(p.Html, "GridView_PPr")
        ' Four rows: the header, the two bonuses and a footer. The footer in row 3 holds the sum
        ' 10 + 30 = 40.
        Assert.Equal(4, ppr.Count)
        Assert.Contains("40", ppr(3))
        Assert.Contains("Potrącenie Mazur", Dane.Wiersze(p.Html, "GridView_PPo")(1))
        ' The deduction grid has one data row and its footer with 25.
        Assert.Contains("25", Dane.Wiersze(p.Html, "GridView_PPo")(2))

        ' The first sort by points puts the 30-point entry first and the second click the 10-point
        ' one, so sorting starts descending.
        p.Zdarzenie("ctl00$ContentPlaceHolder1$GridView_PPr", "Sort$PKT")
        Assert.Contains("Premia Krawczyk", Dane.Wiersze(p.Html, "GridView_PPr")(1))
        p.Zdarzenie("ctl00$ContentPlaceHolder1$GridView_PPr", "Sort$PKT")
        Assert.Contains("Premia Mazur", Dane.Wiersze(p.Html, "GridView_PPr")(1))

        ' Nothing unticks the all-persons box, which makes the person drop-down apply; person 13
        ' has one bonus, so the grid shows the header, one row and the footer.
        p.Zdarzenie("CheckBox_Wszystkie_Osoby_PPr", "", "CheckBox_Wszystkie_Osoby_PPr", Nothing)
        p.Zdarzenie("DropDownList_Osoba_PPr", "", "DropDownList_Osoba_PPr", "13")
        ppr = Dane.Wiersze(p.Html, "GridView_PPr")
        Assert.Equal(3, ppr.Count)
        Assert.Contains("Premia Krawczyk", ppr(1))

        p.Zdarzenie("CheckBox_Pokaz_Opis_PPr", "", "CheckBox_Pokaz_Opis_PPr", "on")
        ' The header row gains the description column.
        Assert.Contains("opis powodu", Dane.Wiersze(p.Html, "GridView_PPr")(0))

        ' E$0 on the first data row opens the entry on Wprowadzanie.aspx, with its description in
        ' the text area.
        p.Zdarzenie("ctl00$ContentPlaceHolder1$GridView_PPr", "E$0")
        Assert.EndsWith("/Wprowadzanie.aspx", p.Url)
        Assert.Contains("Premia Krawczyk</textarea>", p.Html)
    End Sub

    <Fact>
    Public Sub Zasilenia_tworzone_edytowane_ustawiane_zaznaczonym_i_regionowi_z_sumami_i_srodkami()
        Baza.Tabela("DELETE FROM JK_Zs WHERE Zs_Rok = 2032")
        Baza.Tabela("DELETE FROM JK_Pe WHERE YEAR(Pe_Data) = 2032")
        Dane.Wpis(2, Dane.PowodPPo("T4 Spóźnienie"), "2032-02-03", 40, 13, "Potrącenie", Dane.KAT)
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2032, 1, "CheckBox_Pokaz_Zbiorcze")
        ' Opening the page creates the funding rows for the region: 24 for the year.
        Assert.Equal(24, CInt(Baza.Wartosc("SELECT COUNT(*) FROM JK_Zs WHERE Zs_Rok = 2032 AND Zs_Salon LIKE N'F/SIEC/PD/%'")))
        ' With CheckBox1 ticked the grid has 4 rows, which is header, two shop rows and the
        ' footer. Label1 reads 2.
        Assert.Equal(4, Dane.Wiersze(p.Html, "GridView_Zasilenie").Count)
        Assert.Equal("2", p.Tekst("Label1"))

        p.Zdarzenie("CheckBox1", "", "CheckBox1", Nothing)
        ' Unticked, the grid has 8 rows: header, 2 shops × 3 months of quarter 1, and the footer.
        Assert.Equal(8, Dane.Wiersze(p.Html, "GridView_Zasilenie").Count)
        p.Kliknij("Button_Zapisz_Zasilenie", Pole(p, "KAT", 1, "TextBox_Zasilenie_Bazowe"), "1000", Pole(p, "KRK", 2, "TextBox_Zasilenie_Niestandardowe"), "200")
        Assert.Equal(1000, Zs("KAT", 1, "Zs_Bazowa"))
        Assert.Equal(200, Zs("KRK", 2, "Zs_Niestandardowe"))
        Assert.Equal(0, Zs("KRK", 2, "Zs_Bazowa"))

        ' Dodaj_Bazowa sets the typed amount as the base for the ticked rows only, so KRK month 2
        ' keeps base 0.
        p.Kliknij("Button_Dodaj_Bazowa", Pole(p, "KAT", 3, "CheckBox_Zaznaczenie"), "on", Pole(p, "KRK", 3, "CheckBox_Zaznaczenie"), "on", "TextBox_Kwota_Zasilenia", "700")
        Assert.Equal(700, Zs("KAT", 3, "Zs_Bazowa"))
        Assert.Equal(700, Zs("KRK", 3, "Zs_Bazowa"))
        Assert.Equal(0, Zs("KRK", 2, "Zs_Bazowa"))

        p.Zdarzenie("CheckBox1", "", "CheckBox1", "on")
        p.Kliknij("Button_Dodaj_Dodatkowa1", "TextBox_Kwota_Zasilenia1", "30")
        ' Adding 30 for the region sets non-standard to 30 in each of the quarter's 6 shop-months,
        ' replacing the earlier 200. The sum is 6 × 30 = 180.
        Assert.Equal(180, CInt(Baza.Wartosc("SELECT SUM(Zs_Niestandardowe) FROM JK_Zs WHERE Zs_Rok = 2032 AND Zs_Salon LIKE N'F/SIEC/PD/%'")))
        Assert.Equal("2400", p.Tekst("Label2").Replace(" ", ""))
        Assert.Equal("180", p.Tekst("Label6").Replace(" ", ""))
        Assert.Equal("40", p.Tekst("Label_Z_Potracenia").Replace(" ", ""))
        ' Base 1000 + 700 + 700 = 2400, plus 180 non-standard and 40 from the February deduction,
        ' gives 2620.
        Assert.Equal("2620", p.Tekst("Label5").Replace(" ", ""))
        ' In the summary view the footer is row 3 and repeats the three totals.
        Assert.Equal({"", "", "RAZEM:", "2400", "180", "40"}, Dane.Wiersze(p.Html, "GridView_Zasilenie")(3))
    End Sub

    <Fact>
    Public Sub Sortowanie_zasilen_po_salonie_odwraca_kolejnosc_a_sumy_zostaja()
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2034, 4, "CheckBox_Pokaz_Zbiorcze")
        ' The first sort by shop puts KRK before KAT, so it starts descending. The totals footer
        ' stays in row 3.
        p.Zdarzenie("ctl00$ContentPlaceHolder1$GridView_Zasilenie", "Sort$Salon")
        Dim w = Dane.Wiersze(p.Html, "GridView_Zasilenie")
        Assert.StartsWith("[KRK]", w(1)(1))
        Assert.Equal("RAZEM:", w(3)(2))
        p.Zdarzenie("ctl00$ContentPlaceHolder1$GridView_Zasilenie", "Sort$Salon")
        Assert.StartsWith("[KAT]", Dane.Wiersze(p.Html, "GridView_Zasilenie")(1)(1))
    End Sub

    <Fact>
    Public Sub Kierownik_widzi_swoj_region_bez_E_i_bez_edycji_zasilen()
        Baza.Tabela("DELETE FROM JK_Pe WHERE YEAR(Pe_Data) = 2031 AND MONTH(Pe_Data) > 9")
        Dane.Wpis(1, Dane.PowodPPr("T4 Obsługa klienta"), "2031-11-10", 10, 4, "Premia Kamińska", "F/SIEC/PN/GDA/")
        Dim p = Dane.Przeglad("kierownik", "Stare#123", 2031, 4, "CheckBox_Pokaz_PPr", "CheckBox_Pokaz_Zbiorcze")
        ' The manager's region PN is preselected and the list is disabled.
        Assert.Equal("F/SIEC/PN/", Dane.Wybrana(p.Html, "DropDownList_Region"))
        Assert.Matches("<select[^>]*DropDownList_Region""[^>]*aspNetDisabled", p.Html)
        Assert.Contains("Premia Kamińska", Dane.Wiersze(p.Html, "GridView_PPr")(1))
        ' No E button, funding save or region add is rendered for this user.
        Assert.DoesNotContain("value=""E""", p.Html)
        Assert.DoesNotContain("Button_Zapisz_Zasilenie", p.Html)
        Assert.DoesNotContain("Button_Dodaj_Dodatkowa1", p.Html)
    End Sub

    <Fact>
    Public Sub Kwota_zasilenia_ktora_nie_jest_liczba_jest_oznaczona_i_niczego_nie_zeruje()
        Baza.Tabela("DELETE FROM JK_Zs WHERE Zs_Rok = 2036")
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2036, 1, "CheckBox_Pokaz_Zbiorcze")
        ' Every funding row of the year gets known amounts after the page has created them, so any
        ' overwrite would show in the final count.
        Baza.Tabela("UPDATE JK_Zs SET Zs_Bazowa = 500, Zs_Niestandardowe = 50 WHERE Zs_Rok = 2036")
        p.Zdarzenie("CheckBox1", "", "CheckBox1", Nothing)
        Dim zle = Pole(p, "KRK", 2, "TextBox_Zasilenie_Niestandardowe")
        ' "5O" ends in a letter O and is not a number; its field must be rendered with a red
        ' background.
        p.Kliknij("Button_Zapisz_Zasilenie", zle, "5O")
        Assert.Matches("name=""" & Regex.Escape(zle) & """[^>]*background-color:Red", p.Html)
        p.Kliknij("Button_Dodaj_Bazowa", Pole(p, "KAT", 3, "CheckBox_Zaznaczenie"), "on", "TextBox_Kwota_Zasilenia", "1.5")
        ' "1.5" in the amount box is also marked red.
        Assert.Matches("\$TextBox_Kwota_Zasilenia""[^>]*background-color:Red", p.Html)
        p.Zdarzenie("CheckBox1", "", "CheckBox1", "on")
        p.Kliknij("Button_Dodaj_Dodatkowa1", "TextBox_Kwota_Zasilenia1", "sto")
        ' All 24 rows must still hold 500 and 50, so none of the three bad inputs wrote anything.
        Assert.Equal(24, CInt(Baza.Wartosc("SELECT COUNT(*) FROM JK_Zs WHERE Zs_Rok = 2036 AND Zs_Bazowa = 500 AND Zs_Niestandardowe = 50")))
    End Sub

    ' Full name of an input in the funding grid row of the shop (code) and month.
    Private Shared Function Pole(p As Przegladarka, salon As String, miesiac As Integer, id As String) As String
        Dim w = Dane.Wiersze(p.Html, "GridView_Zasilenie")
        ' Column 1 starts with "[code]" and column 2 ends with "/month".
        Dim i = w.FindIndex(Function(r) r(1).StartsWith("[" & salon & "]") AndAlso r(2).EndsWith("/" & miesiac))
        ' List index i counts the header as 0, so the first data row (i = 1) becomes ctl02.
        ' p.Nazwa turns that fragment into the posted name.
        Return p.Nazwa("ctl" & (i + 1).ToString("00") & "$" & id)
    End Function

    Private Shared Function Zs(salon As String, miesiac As Integer, kolumna As String) As Integer
        ' Reads one column for the given shop and month of the year Zasilenia_… uses, from the PD
        ' region path.
        Return CInt(Baza.Wartosc("SELECT " & kolumna & " FROM JK_Zs WHERE Zs_Rok = 2032 AND Zs_Miesiac = " & miesiac & " AND Zs_Salon = N'F/SIEC/PD/" & salon & "/'"))
    End Function

End Class

' Data and page helpers of PrzegladTests and WprowadzanieTests.
Friend Module Dane

    ''' <summary>
    ''' Shop paths in region PD; Wpis derives the region from their first ten characters.
    ''' </summary>
    Public Const KAT As String = "F/SIEC/PD/KAT/"
    Public Const KRK As String = "F/SIEC/PD/KRK/"

    ''' <summary>Signs in and opens Przeglad for the year and quarter (1-4), ticking the given check boxes.</summary>
    Public Function Przeglad(login As String, haslo As String, rok As Integer, kwartal As Integer, ParamArray pola() As String) As Przegladarka
        Dim p As New Przegladarka()
        p.Zaloguj(login, haslo)
        p.Zdarzenie("TextBox_Rok", "", "TextBox_Rok", rok.ToString())
        ' The quarter postback is skipped when the wanted quarter is already selected.
        If Wybrana(p.Html, "DropDownList_Kwartal") <> kwartal.ToString() Then p.Zdarzenie("DropDownList_Kwartal", "", "DropDownList_Kwartal", kwartal.ToString())
        For Each pole In pola
            p.Zdarzenie(pole, "", pole, "on")
        Next
        Return p
    End Function

    Public Function PowodPPr(nazwa As String) As Integer
        ' Get-or-create by exact name. The second query reads the ID back, including a freshly
        ' inserted one.
        If Baza.Wartosc("SELECT PPr_ID FROM JK_PPr WHERE PPr_Powod = N'" & nazwa & "'") Is Nothing Then
            Baza.Tabela("INSERT INTO JK_PPr (PPr_Powod, PPr_Kiedy, PPr_Wartosc, PPr_Salonow, PPr_Opis, PPr_Archiwalny) VALUES (N'" & nazwa & "', N'miesięcznie', 10, -1, N'Opis " & nazwa & "', 0)")
        End If
        Return CInt(Baza.Wartosc("SELECT PPr_ID FROM JK_PPr WHERE PPr_Powod = N'" & nazwa & "'"))
    End Function

    Public Function PowodPPo(nazwa As String) As Integer
        If Baza.Wartosc("SELECT PPo_ID FROM JK_PPo WHERE PPo_Powod = N'" & nazwa & "'") Is Nothing Then
            Baza.Tabela("INSERT INTO JK_PPo (PPo_Powod, PPo_Kiedy, PPo_Wartosc, PPo_Opis, PPo_Archiwalny) VALUES (N'" & nazwa & "', N'doraźnie', 25, N'Opis " & nazwa & "', 0)")
        End If
        Return CInt(Baza.Wartosc("SELECT PPo_ID FROM JK_PPo WHERE PPo_Powod = N'" & nazwa & "'"))
    End Function

    ''' <summary>A JK_Pe entry as Wprowadzanie stores it (typ 1 bonus, 2 deduction), by ADMIN.</summary>
    Public Sub Wpis(typ As Integer, powod As Integer, data As String, wartosc As Integer, osoba As Integer, opis As String, salon As String, Optional zaOkres As String = "Styczeń 2031")
        ' salon.Substring(0, 10) takes the region path, for example F/SIEC/PD/ from
        ' F/SIEC/PD/KAT/, so salon must be at least ten characters long.
        Baza.Tabela("INSERT INTO JK_Pe (Pe_Typ, Pe_Powod, Pe_Data, Pe_Wartosc, Pe_Osoba, Pe_Opis, Pe_Operator, Pe_ZaOkres, Pe_Region, Pe_Salon, Pe_DateTime, Pe_Archiwalny) VALUES (" &
                    typ & ", " & powod & ", '" & data & "', " & wartosc & ", " & osoba & ", N'" & opis & "', 1, N'" & zaOkres & "', N'" & salon.Substring(0, 10) & "', N'" & salon & "', getdate(), 0)")
    End Sub

    ''' <summary>Rows of the grid whose id ends with grid: cell texts, header first, footer last.</summary>
    Public Function Wiersze(html As String, grid As String) As List(Of String())
        ' Unlike KnfTests.Wiersze, this also matches <tr> tags that have attributes, and it keeps
        ' non-breaking spaces.
        Dim tabela = Regex.Match(html, "<table[^>]*id=""[^""]*_" & grid & """.*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(tabela, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().Select(
            Function(r) Regex.Matches(r.Groups(1).Value, "<t[dh][^>]*>(.*?)</t[dh]>", RegexOptions.Singleline).Cast(Of Match)().Select(
                Function(c) WebUtility.HtmlDecode(Regex.Replace(c.Groups(1).Value, "<[^>]+>", "")).Trim()).ToArray()).ToList()
    End Function

    ''' <summary>The message of a validator when it shows, else "".</summary>
    Public Function Komunikat(html As String, id As String) As String
        Dim m = Regex.Match(html, "<span id=""[^""]*_" & id & """([^>]*)>([^<]*)<")
        ' A validator that is not showing has "hidden" among its span attributes and gives an
        ' empty string. Otherwise the decoded span text is returned.
        Return If(m.Groups(1).Value.Contains("hidden"), "", WebUtility.HtmlDecode(m.Groups(2).Value))
    End Function

    ''' <summary>The selected value of the drop-down list whose name ends with id.</summary>
    Public Function Wybrana(html As String, id As String) As String
        Dim lista = Regex.Match(html, "<select[^>]*name=""[^""]*\$" & id & """.*?</select>", RegexOptions.Singleline).Value
        ' Returns an empty string when no option carries selected="selected".
        Return WebUtility.HtmlDecode(Regex.Match(lista, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value)
    End Function

End Module
