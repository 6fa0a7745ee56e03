Imports System.Text.RegularExpressions
Imports Xunit

' Recording and editing a bonus or a deduction (years 2033-2034; region PD of ADMIN).
Public Class WprowadzanieTests

    <Fact>
    Public Sub Premia_i_potracenie_zapisane_dla_pracownika_salonu_widac_w_przegladzie()
        ' Clears the first quarter of 2033 so that the grid rows and Rows(0) checked below can
        ' only come from entries saved in this test.
        Baza.Tabela("DELETE FROM JK_Pe WHERE YEAR(Pe_Data) = 2033 AND MONTH(Pe_Data) < 4")
        Dim pr = Dane.PowodPPr("T4 Obsługa klienta"), po = Dane.PowodPPo("T4 Spóźnienie")
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2033, 1, "CheckBox_Pokaz_PPr", "CheckBox_Pokaz_PPo")
        p.Kliknij("Button_Dodaj_PPr")
        Assert.Equal("POWÓD PREMIOWY", p.Tekst("Label1"))
        ' An AutoPostBack control is named both as the event target and as a field holding the new
        ' value, as a browser posts it with the change event.
        p.Zdarzenie("DropDownList_Salon", "", "DropDownList_Salon", Dane.KRK)
        p.Kliknij("Button_Szukaj", "TextBox_Oceniany_Szukaj", "mazur")
        ' The search with "mazur" has to leave the employee list with value "12" selected.
        Assert.Equal("12", Dane.Wybrana(p.Html, "DropDownList_Oceniany"))
        p.Zdarzenie("TextBox_Data_Oceny", "", "TextBox_Data_Oceny", "2033-02-10")
        p.Zdarzenie("DropDownList_Powod", "", "DropDownList_Powod", pr.ToString())
        p.Kliknij("Button_Zapisz", "TextBox_Uzasadnienie", "Za obsługę")
        Assert.EndsWith("/Przeglad.aspx", p.Url)
        ' Skip(4).Take(2) picks the fifth and sixth cells of that row, the person and the
        ' justification typed in.
        Assert.Equal({"Mazur Krzysztof", "Za obsługę"}, Dane.Wiersze(p.Html, "GridView_PPr")(1).Skip(4).Take(2))

        p.Kliknij("Button_Dodaj_PPo")
        Assert.Equal("POTRĄCENIE", p.Tekst("Label1"))
        p.Zdarzenie("DropDownList_Powod", "", "DropDownList_Powod", po.ToString())
        ' The deduction also gets the month and year it counts for; the database check below
        ' expects them joined as "Marzec 2033".
        p.Kliknij("Button_Zapisz", "TextBox_Uzasadnienie", "Spóźnienie 15 min", "DropDownList_Misiac_Uwzglednij", "Marzec", "TextBox_Rok_Uwzglednij", "2033")
        Assert.Equal({"Mazur Krzysztof", "Spóźnienie 15 min"}, Dane.Wiersze(p.Html, "GridView_PPo")(1).Skip(4).Take(2))
        ' The form never posts 25, so the expected Pe_Wartosc has to be filled in by the
        ' application rather than typed.
        Dim w = Baza.Tabela("SELECT Pe_Region, Pe_Salon, Pe_Osoba, Pe_Wartosc, Pe_ZaOkres FROM JK_Pe WHERE Pe_Typ = 2 AND YEAR(Pe_Data) = 2033 AND MONTH(Pe_Data) < 4").Rows(0)
        Assert.Equal({"F/SIEC/PD/", Dane.KRK, "12", "25", "Marzec 2033"}, w.ItemArray.Select(Function(x) x.ToString()))
    End Sub

    <Fact>
    Public Sub Data_spoza_kwartalu_lub_roku_jest_oznaczona()
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2033, 1, "CheckBox_Pokaz_PPr")
        p.Kliknij("Button_Dodaj_PPr")
        ' May lies outside quarter 1, which the overview was opened with.
        p.Zdarzenie("TextBox_Data_Oceny", "", "TextBox_Data_Oceny", "2033-05-01")
        Assert.Equal("Data spoza wybranego kwartału!", Dane.Komunikat(p.Html, "RequiredFieldValidator2"))
        p.Zdarzenie("DropDownList_Kwartal", "", "DropDownList_Kwartal", "2")
        ' After switching to quarter 2 the same 2033-05-01 date gives no message.
        Assert.Equal("", Dane.Komunikat(p.Html, "RequiredFieldValidator2"))
        ' April has only 30 days; this non-existent date gets the same message.
        p.Zdarzenie("TextBox_Data_Oceny", "", "TextBox_Data_Oceny", "2033-04-31")
        Assert.Equal("Data spoza wybranego kwartału!", Dane.Komunikat(p.Html, "RequiredFieldValidator2"))
        ' "$Button_Zapisz" followed by a quote matches the end of the button's name attribute, so
        ' the save button is not in the page at all.
        Assert.DoesNotContain("$Button_Zapisz""", p.Html)
        ' Quarter 2 again, but of 2034 while the form works in 2033.
        p.Zdarzenie("TextBox_Data_Oceny", "", "TextBox_Data_Oceny", "2034-05-01")
        Assert.Equal("Data spoza wybranego kwartału!", Dane.Komunikat(p.Html, "RequiredFieldValidator2"))
    End Sub

    <Fact>
    Public Sub Nieudany_zapis_jest_pokazany()
        Baza.Tabela("DELETE FROM JK_Pe WHERE YEAR(Pe_Data) = 2037")
        Dim pj = Dane.PowodPPr("T17 Raz w regionie")
        ' The reason is reconfigured and an entry with it is recorded in February 2037 before the
        ' form opens; saving a second entry with it is then expected to fail.
        Baza.Tabela("UPDATE JK_PPr SET PPr_Salonow = 1, PPr_Kiedy = N'T17 jednorazowo' WHERE PPr_ID = " & pj)
        Dane.Wpis(1, pj, "2037-02-06", 10, 13, "Już przyznany", Dane.KAT)
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2037, 1, "CheckBox_Pokaz_PPr")
        p.Kliknij("Button_Dodaj_PPr")
        p.Zdarzenie("TextBox_Data_Oceny", "", "TextBox_Data_Oceny", "2037-02-10")
        ' The type is chosen by the PPr_Kiedy text set just above, so the reason list shows that
        ' type.
        p.Zdarzenie("RadioButtonList_Typ_Powodu", "", "RadioButtonList_Typ_Powodu", "T17 jednorazowo")
        p.Kliknij("Button_Zapisz", "TextBox_Uzasadnienie", "Bez powodu")
        Assert.Equal("Zapis nie powiódł się!", Dane.Komunikat(p.Html, "CustomValidator_Zapis"))
        ' Only the entry recorded before the form was opened remains; the refused save added no
        ' row.
        Assert.Equal(1, CInt(Baza.Wartosc("SELECT COUNT(*) FROM JK_Pe WHERE YEAR(Pe_Data) = 2037")))
    End Sub

    <Fact>
    Public Sub Edycja_otwiera_wpis_w_jego_salonie_i_miesiacu_archiwizuje_stary_i_zapisuje_nowy()
        Baza.Tabela("DELETE FROM JK_Pe WHERE YEAR(Pe_Data) = 2033 AND MONTH(Pe_Data) BETWEEN 7 AND 9")
        Dim pa = Dane.PowodPPo("T4 Spóźnienie"), pb = Dane.PowodPPo("T4 Brak identyfikatora")
        Dane.Wpis(2, pa, "2033-08-05", 25, 12, "Stare uzasadnienie", Dane.KRK, "Sierpień 2033")
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2033, 3, "CheckBox_Pokaz_PPo")
        ' A reason chosen in an earlier, abandoned entry must not replace the edited entry's one.
        p.Kliknij("Button_Dodaj_PPo")
        ' A different reason pb is picked and the form abandoned, so the edit below must show pa.
        p.Zdarzenie("DropDownList_Powod", "", "DropDownList_Powod", pb.ToString())
        p.Kliknij("Button_Powrot")
        ' The grid is targeted by its full name because Nazwa only resolves input names.
        p.Zdarzenie("ctl00$ContentPlaceHolder1$GridView_PPo", "E$0")
        Assert.Equal({Dane.KRK, "12", "Sierpień", pa.ToString()},
                     {"DropDownList_Salon", "DropDownList_Oceniany", "DropDownList_Misiac_Uwzglednij", "DropDownList_Powod"}.Select(Function(id) Dane.Wybrana(p.Html, id)))
        ' 2033-08-05 lies in quarter 3, so the edited entry raises no out-of-quarter message.
        Assert.Equal("", Dane.Komunikat(p.Html, "RequiredFieldValidator2"))
        p.Kliknij("Button_Zapisz", "TextBox_Uzasadnienie", "Nowe uzasadnienie")
        Assert.EndsWith("/Przeglad.aspx", p.Url)
        Assert.Equal(3, Dane.Wiersze(p.Html, "GridView_PPo").Count)
        Dim t = Baza.Tabela("SELECT Pe_Archiwalny, Pe_Opis, Pe_Salon, Pe_Osoba, Pe_ZaOkres, Pe_Powod FROM JK_Pe WHERE YEAR(Pe_Data) = 2033 AND MONTH(Pe_Data) BETWEEN 7 AND 9 ORDER BY Pe_ID")
        Assert.Equal(2, t.Rows.Count)
        ' ORDER BY Pe_ID puts the original row first; it stays in the table flagged archived
        ' rather than being updated.
        Assert.True(CBool(t.Rows(0)("Pe_Archiwalny")))
        ' The new row copies salon, person, period and reason from the edited entry and carries
        ' only the new justification.
        Assert.Equal({"False", "Nowe uzasadnienie", Dane.KRK, "12", "Sierpień 2033", pa.ToString()}, t.Rows(1).ItemArray.Select(Function(x) x.ToString()))
    End Sub

    <Fact>
    Public Sub Edycja_wpisu_z_powodem_raz_w_miesiacu_regionu_zachowuje_powod_a_nowy_wpis_go_nie_dostaje()
        Baza.Tabela("DELETE FROM JK_Pe WHERE YEAR(Pe_Data) = 2034 AND MONTH(Pe_Data) BETWEEN 4 AND 6")
        Dim pr = Dane.PowodPPr("T10 Raz w regionie")
        Baza.Tabela("UPDATE JK_PPr SET PPr_Salonow = 1 WHERE PPr_ID = " & pr)
        Baza.Tabela("UPDATE JK_PPr SET PPr_Kiedy = N'kwartalnie' WHERE PPr_ID = " & Dane.PowodPPr("T10 Kwartalny"))
        Dane.Wpis(1, pr, "2034-05-06", 10, 12, "Raz w maju", Dane.KRK)
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2034, 2, "CheckBox_Pokaz_PPr")
        p.Zdarzenie("ctl00$ContentPlaceHolder1$GridView_PPr", "E$0")
        ' Opening the existing entry preselects its reason, even though the reason has already
        ' been used once in that month.
        Assert.Equal(pr.ToString(), Dane.Wybrana(p.Html, "DropDownList_Powod"))
        ' Another reason type while editing lists its own reasons (without the entry's), and back.
        p.Zdarzenie("RadioButtonList_Typ_Powodu", "", "RadioButtonList_Typ_Powodu", "kwartalnie")
        Assert.NotEqual(pr.ToString(), Dane.Wybrana(p.Html, "DropDownList_Powod"))
        p.Zdarzenie("RadioButtonList_Typ_Powodu", "", "RadioButtonList_Typ_Powodu", "Wszystkie typy")
        Assert.Equal(pr.ToString(), Dane.Wybrana(p.Html, "DropDownList_Powod"))
        p.Kliknij("Button_Zapisz", "TextBox_Uzasadnienie", "Raz w maju, poprawione")
        Dim t = Baza.Tabela("SELECT Pe_Archiwalny, Pe_Powod FROM JK_Pe WHERE YEAR(Pe_Data) = 2034 AND MONTH(Pe_Data) BETWEEN 4 AND 6 ORDER BY Pe_ID")
        ' Both the archived original and its replacement keep pr.
        Assert.Equal({"True " & pr, "False " & pr}, t.Rows.Cast(Of Data.DataRow).Select(Function(r) r(0).ToString() & " " & r(1).ToString()))
        p.Kliknij("Button_Dodaj_PPr")
        p.Zdarzenie("TextBox_Data_Oceny", "", "TextBox_Data_Oceny", "2034-05-20")
        ' For a new entry in the same month, pr is not offered; the regex cuts the reason select
        ' from its name to its closing tag.
        Assert.DoesNotContain("value=""" & pr & """", Regex.Match(p.Html, "\$DropDownList_Powod"".*?</select>", RegexOptions.Singleline).Value)
    End Sub

    <Fact>
    Public Sub Formularz_zaczyna_od_wszystkich_typow_powodow()
        Baza.Tabela("DELETE FROM JK_Pe WHERE YEAR(Pe_Data) = 2034 AND MONTH(Pe_Data) BETWEEN 7 AND 9")
        Dim pr = Dane.PowodPPr("T4 Obsługa klienta")
        Baza.Tabela("UPDATE JK_PPr SET PPr_Kiedy = N'kwartalnie' WHERE PPr_ID = " & Dane.PowodPPr("T10 Kwartalny"))
        Dane.Wpis(1, pr, "2034-08-05", 10, 12, "Miesięczny", Dane.KRK)
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2034, 3, "CheckBox_Pokaz_PPr", "CheckBox_Pokaz_PPo")
        p.Kliknij("Button_Dodaj_PPr")
        p.Zdarzenie("RadioButtonList_Typ_Powodu", "", "RadioButtonList_Typ_Powodu", "kwartalnie")
        p.Kliknij("Button_Powrot")
        p.Zdarzenie("ctl00$ContentPlaceHolder1$GridView_PPr", "E$0")
        ' The earlier switch to "kwartalnie" in an abandoned form does not hide the monthly reason
        ' of the edited entry.
        Assert.Equal(pr.ToString(), Dane.Wybrana(p.Html, "DropDownList_Powod"))
        p.Kliknij("Button_Powrot")
        p.Kliknij("Button_Dodaj_PPo")
        ' A fresh deduction form lists one option for each non-archived PPo reason, so no type
        ' filter carries over from the bonus form.
        Assert.Equal(Baza.Wartosc("SELECT COUNT(*) FROM JK_PPo WHERE PPo_Archiwalny = 0"),
                     Regex.Matches(Regex.Match(p.Html, "\$DropDownList_Powod"".*?</select>", RegexOptions.Singleline).Value, "<option").Count)
    End Sub

    <Fact>
    Public Sub Po_zmianie_regionu_formularz_podaje_salon_i_pracownikow_nowego_regionu()
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2033, 1, "CheckBox_Pokaz_PPo")
        p.Kliknij("Button_Dodaj_PPo")
        p.Zdarzenie("DropDownList_Salon", "", "DropDownList_Salon", Dane.KRK)
        p.Kliknij("Button_Powrot")
        ' The region is changed on the overview page, outside the entry form.
        p.Zdarzenie("DropDownList_Region", "", "DropDownList_Region", "F/SIEC/PN/")
        p.Kliknij("Button_Dodaj_PPo")
        ' The salon picked before the region change must not be kept; the new region's salon and
        ' employee "4" are expected.
        Assert.Equal("F/SIEC/PN/GDA/", Dane.Wybrana(p.Html, "DropDownList_Salon"))
        Assert.Equal("4", Dane.Wybrana(p.Html, "DropDownList_Oceniany"))
    End Sub

    <Fact>
    Public Sub Zablokowany_miesiac_ukrywa_zapis()
        Baza.Tabela("DELETE FROM JK_Pe WHERE YEAR(Pe_Data) = 2034 AND MONTH(Pe_Data) < 4")
        Baza.Tabela("DELETE FROM JK_Pbo WHERE Pbo_Rok = 2034")
        Dane.Wpis(2, Dane.PowodPPo("T4 Spóźnienie"), "2034-01-10", 25, 13, "W zablokowanym miesiącu", Dane.KAT)
        ' A lock record for January 2034 in salon KAT, inserted straight into the table.
        Baza.Tabela("INSERT INTO JK_Pbo (Pbo_Region, Pbo_Salon, Pbo_Rok, Pbo_Miesiac, Pbo_Typ, Pbo_Blokada, Pbo_Eksport) VALUES (N'F/SIEC/PD/', N'" & Dane.KAT & "', 2034, 1, 1, 1, 0)")
        Dim p = Dane.Przeglad("admin", "Admin#2026", 2034, 1, "CheckBox_Pokaz_PPo")
        p.Kliknij("Button_Dodaj_PPo")
        p.Zdarzenie("DropDownList_Salon", "", "DropDownList_Salon", Dane.KAT)
        p.Zdarzenie("TextBox_Data_Oceny", "", "TextBox_Data_Oceny", "2034-01-20")
        Assert.Equal("Miesiąc jest zablokowany - zapis niemożliwy!", Dane.Komunikat(p.Html, "RequiredFieldValidator3"))
        ' While the locked-month message shows, the save button is absent.
        Assert.DoesNotContain("$Button_Zapisz""", p.Html)
        p.Zdarzenie("TextBox_Data_Oceny", "", "TextBox_Data_Oceny", "2034-02-20")
        ' February has no lock record, so the save button comes back.
        Assert.Contains("$Button_Zapisz""", p.Html)
    End Sub

End Class
