Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' Administration (Knf.aspx) - shops tree, reason catalogues, user lists, locking months (years 2035-2039).
Public Class KnfTests

    ''' <summary>
    ''' Drives the administration page through a simulated browser signed in as ADMIN, then checks
    ''' both the rendered grids and the database rows behind them. Each test opens one panel with
    ''' Knf. It acts through Kliknij, a button with posted field name/value pairs, or through
    ''' Zdarzenie, a postback with a target and an argument such as "E$row", "U$row" or
    ''' "Sort$column". It reads the results back with Wiersze, Wiersz and Przycisk. Cel is the name
    ''' prefix of content controls, needed where the event target must be a full control name. Test
    ''' rows carry unique names or the lock year, and tests archive, delete or restore what they
    ''' change.
    ''' </summary>
    Private Const Cel As String = "ctl00$ContentPlaceHolder1$"

    <Fact>
    Public Sub Drzewo_pokazuje_regiony_i_salony()
        Dim p = Knf("CheckBox_Pokaz_Salony")
        Dim strona = WebUtility.HtmlDecode(p.Html)
        ' Levels 3 and 4 of the centre table must each appear in the decoded page as "[code]
        ' name"; the page is HtmlDecoded first so that names with entities still match.
        For Each w As DataRow In Baza.Tabela("SELECT CNT_Kod, CNT_Nazwa FROM CDN.Centra WHERE CNT_Poziom IN (3, 4)", Baza.FIRMA).Rows
            Assert.Contains("[" & w(0).ToString() & "] " & w(1).ToString(), strona)
        Next
    End Sub

    <Fact>
    Public Sub Powod_premiowy_dodany_duplikat_odrzucony_edytowany_i_zarchiwizowany()
        ' A GUID fragment makes the name unique per run, so the duplicate check and the SQL
        ' lookups by name only hit this test's row.
        Dim n = "Test35 premia " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim p = Knf("CheckBox_Pokaz_Premie")
        p.Kliknij("Button_Dodaj_PPr")
        ' The posted pairs fill the add form. The value "1" of the second drop-down list shows up
        ' as the fifth cell of the new row.
        p.Kliknij("Button_Zapisz_PPr", "TextBox10", n, "TextBox11", "opis", "DropDownList_PPr_kiedy", "miesięcznie", "TextBox13", "7", "DropDownList_PPr_kiedy0", "1")
        ' The first and last cells have no text once tags are stripped. The cells between are
        ' name, period, value, the second list's value and the description.
        Assert.Equal({"", n, "miesięcznie", "7", "1", "opis", ""}, Wiersze(p, "GridView_PPr").Find(Function(w) w.Contains(n)))

        p.Kliknij("Button_Dodaj_PPr")
        ' The upper-case form of an existing name must still be refused, so the duplicate check
        ' ignores letter case.
        p.Kliknij("Button_Zapisz_PPr", "TextBox10", n.ToUpper(), "TextBox11", "inny", "TextBox13", "8")
        Assert.Equal("Taki powód premiowy już istnieje!", p.Tekst("CustomValidator2"))
        p.Kliknij("Button_Anuluj_PPr")
        ' Exactly one row after cancelling shows that the refused entry was never written.
        Assert.Equal(1, CInt(Baza.Wartosc("SELECT COUNT(*) FROM JK_PPr WHERE PPr_Powod = N'" & n & "'")))

        ' Posts the GridView command "E$<data-row index>" to open the row for editing; Wiersz
        ' turns the list position into that index.
        p.Zdarzenie(Cel & "GridView_PPr", "E$" & Wiersz(p, "GridView_PPr", n))
        Assert.Contains("value=""" & n & """", p.Html)
        ' Only the changed fields are posted. The name stays as filled into the form, so the
        ' lookup by name below still finds the row. The -1 from the second list is stored in
        ' PPr_Salonow.
        p.Kliknij("Button_Zapisz_PPr", "TextBox13", "9", "DropDownList_PPr_kiedy", "kwartalnie", "DropDownList_PPr_kiedy0", "-1")
        Dim r = Baza.Tabela("SELECT PPr_Wartosc, PPr_Kiedy, PPr_Salonow FROM JK_PPr WHERE PPr_Powod = N'" & n & "'").Rows(0)
        Assert.Equal({"9", "kwartalnie", "-1"}, r.ItemArray.Select(Function(x) x.ToString()).ToArray())

        ' U$ archives rather than deletes. The row leaves the grid, so Wiersz gives -1, while the
        ' table row stays with PPr_Archiwalny set.
        p.Zdarzenie(Cel & "GridView_PPr", "U$" & Wiersz(p, "GridView_PPr", n))
        Assert.Equal(-1, Wiersz(p, "GridView_PPr", n))
        Assert.True(CBool(Baza.Wartosc("SELECT PPr_Archiwalny FROM JK_PPr WHERE PPr_Powod = N'" & n & "'")))
    End Sub

    <Fact>
    Public Sub Potracenie_dodane_duplikat_odrzucony_edytowane_i_zarchiwizowane()
        Dim n = "Test35 potracenie " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim p = Knf("CheckBox_Pokaz_Potracenia")
        p.Kliknij("Button_Dodaj_PPo")
        p.Kliknij("Button_Zapisz_PPo", "TextBox5", n, "TextBox9", "opis", "DropDownList_PPo_kiedy", "doraźnie", "TextBox7", "12")
        Assert.Equal({"", n, "doraźnie", "12", "opis", ""}, Wiersze(p, "GridView_PPo").Find(Function(w) w.Contains(n)))

        p.Kliknij("Button_Dodaj_PPo")
        ' Lower case this time, so the duplicate check must ignore case in both directions.
        p.Kliknij("Button_Zapisz_PPo", "TextBox5", n.ToLower(), "TextBox9", "inny", "TextBox7", "1")
        Assert.Equal("Takie potrącenie już istnieje!", p.Tekst("CustomValidator3"))
        p.Kliknij("Button_Anuluj_PPo")

        p.Zdarzenie(Cel & "GridView_PPo", "E$" & Wiersz(p, "GridView_PPo", n))
        ' The edit changes only value and description. The next row check confirms that name and
        ' period are kept.
        p.Kliknij("Button_Zapisz_PPo", "TextBox7", "15", "TextBox9", "nowy opis")
        Assert.Equal({"", n, "doraźnie", "15", "nowy opis", ""}, Wiersze(p, "GridView_PPo").Find(Function(w) w.Contains(n)))

        p.Zdarzenie(Cel & "GridView_PPo", "U$" & Wiersz(p, "GridView_PPo", n))
        Assert.Equal(-1, Wiersz(p, "GridView_PPo", n))
        Assert.True(CBool(Baza.Wartosc("SELECT PPo_Archiwalny FROM JK_PPo WHERE PPo_Powod = N'" & n & "'")))
    End Sub

    ' A header click used to fail (RowCommand read "Sort" as a row index) and then showed the old order.
    <Fact>
    Public Sub Klikniecie_naglowka_porzadkuje_liste_w_obie_strony()
        Dim n = "Test35 sort " & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Two rows with values 1 and 999, named n1 and n999, put both extremes into the list, so
        ' the order can be checked even when other data is present.
        For Each w In {1, 999}
            Baza.Tabela("INSERT INTO JK_PPr (PPr_Powod, PPr_Kiedy, PPr_Wartosc, PPr_Salonow, PPr_Opis, PPr_Archiwalny) VALUES (N'" & n & w & "', N'miesięcznie', " & w & ", -1, N'', 0)")
        Next
        Try
            Dim p = Knf("CheckBox_Pokaz_Premie")
            ' The first click on this header must give descending order and the second ascending,
            ' as the two asserts below require.
            p.Zdarzenie(Cel & "GridView_PPr", "Sort$Wartość (pkt)")
            ' Skip(1) drops the header; column 3 holds the value in points, read with CInt.
            Dim wartosci = Wiersze(p, "GridView_PPr").Skip(1).Select(Function(w) CInt(w(3))).ToList()
            Assert.Equal(wartosci.OrderByDescending(Function(x) x), wartosci)
            Assert.True(wartosci.IndexOf(999) < wartosci.IndexOf(1))
            p.Zdarzenie(Cel & "GridView_PPr", "Sort$Wartość (pkt)")
            wartosci = Wiersze(p, "GridView_PPr").Skip(1).Select(Function(w) CInt(w(3))).ToList()
            Assert.Equal(wartosci.OrderBy(Function(x) x), wartosci)
        Finally
            ' Archiving takes both rows out of the active list for later tests; LIKE on the shared
            ' prefix catches n1 and n999.
            Baza.Tabela("UPDATE JK_PPr SET PPr_Archiwalny = 1 WHERE PPr_Powod LIKE N'" & n & "%'")
        End Try
    End Sub

    <Fact>
    Public Sub Kazda_lista_typu_pokazuje_swoich_uzytkownikow()
        Dim p = Knf("CheckBox_Pokaz_Userow")
        ' Index i maps to the ParamT_1 code 4 - i: Administrator is 4, Kontrolny 3, Oceniający 2
        ' and Oceniany 1.
        Dim typy = {"Administrator", "Kontrolny", "Oceniający", "Oceniany"}
        For i = 0 To 3
            Dim typ = typy(i)
            p.Zdarzenie("RadioButtonList1", "", "RadioButtonList1", typ)
            Dim w = Wiersze(p, "GridView1").Skip(1).ToList()
            ' Every shown row must carry the selected type in column 1. Every operator with
            ' Param_1 = 0 and that code must appear by login in column 2.
            Assert.All(w, Sub(x) Assert.Equal(typ, x(1)))
            For Each u As DataRow In Baza.Tabela("SELECT Operator FROM JK_Operatorzy WHERE Param_1 = 0 AND ParamT_1 = '" & (4 - i) & "'").Rows
                Assert.Contains(w, Function(x) x(2) = u(0).ToString())
            Next
        Next
        p.Zdarzenie("RadioButtonList1", "", "RadioButtonList1", "Oceniający")
        ' Without CheckBox1 no row reads ZABLOKOWANY; ticking it must add at least one such row to
        ' the Oceniający list.
        Assert.DoesNotContain(Wiersze(p, "GridView1"), Function(x) x.Contains("ZABLOKOWANY"))
        p.Zdarzenie("CheckBox1", "", "CheckBox1", "on")
        Assert.Contains(Wiersze(p, "GridView1"), Function(x) x.Contains("ZABLOKOWANY"))
    End Sub

    <Fact>
    Public Sub Miesiac_salonu_blokowany_B_odblokowany_O_a_Zablokuj_wszystkie_blokuje_reszte()
        ' Clears the lock year, so the lock grids and Pbo see only the entries made here.
        Baza.Tabela("DELETE FROM JK_Pe WHERE YEAR(Pe_Data) = 2035")
        Baza.Tabela("DELETE FROM JK_Pbo WHERE Pbo_Rok = 2035")
        ' Pe_Typ 2 entries are deductions and feed the PPo lock grid, while Pe_Typ 1 feeds the PPr
        ' grid. March at GDA gets both, April at SZC only a deduction.
        Wpis(2, "2035-03-10", "GDA")
        Wpis(2, "2035-04-10", "SZC")
        Wpis(1, "2035-03-12", "GDA")
        Dim p = Knf("CheckBox_Pokaz_Blokowanie_Okresow")

        ' Locking a deduction month writes Pbo_Typ 1, which is the reverse of the Pe_Typ
        ' numbering; Pbo(1, 3) then reads month 3.
        p.Kliknij(Przycisk(p, "GridView_Blokowanie_PPo", "2035-03", "GDA", "Button_B"))
        Assert.Equal("True", Pbo(1, 3))
        p.Zdarzenie("RadioButtonList_PPo", "", "RadioButtonList_PPo", "Zablokowane")
        ' With the locked filter, the month's row must show its box checked. The regex takes the
        ' first row that begins with that month.
        Assert.Contains("checked", Regex.Match(p.Html, "<tr>\s*<td>2035-03</td>.*?</tr>", RegexOptions.Singleline).Value)
        p.Kliknij(Przycisk(p, "GridView_Blokowanie_PPo", "2035-03", "GDA", "Button_O"))
        Assert.Equal("False", Pbo(1, 3))
        ' Unlocking deductions leaves bonuses alone: no bonus lock row exists yet, so Pbo returns
        ' an empty string.
        Assert.Equal("", Pbo(2, 3))

        p.Kliknij(Przycisk(p, "GridView_Blokowanie_PPr", "2035-03", "GDA", "Button_B"))
        Assert.Equal("True", Pbo(2, 3))

        ' "Zablokuj wszystkie" locks every unlocked month in the list; other tests' months are put back.
        p.Zdarzenie("RadioButtonList_PPo", "", "RadioButtonList_PPo", "Niezablokowane")
        ' Snapshots the open lock rows of every year and the highest lock ID, so the finally block
        ' can undo the lock-all for other tests' months.
        Dim otwarte = Baza.Tabela("SELECT Pbo_ID FROM JK_Pbo WHERE Pbo_Blokada = 0").Rows.Cast(Of DataRow)().Select(Function(w) w(0).ToString()).ToList()
        Dim ostatni = Baza.Wartosc("SELECT ISNULL(MAX(Pbo_ID), 0) FROM JK_Pbo").ToString()
        Try
            p.Kliknij("Button_Blokowanie_PPo_Zablokuj_Wszystkie")
            Assert.Equal("True", Pbo(1, 3))
            ' April gets locked too although it had no lock row before, because the SZC deduction
            ' month was listed as unlocked. Pbo reads the newest row of the month for any shop.
            Assert.Equal("True", Pbo(1, 4))
            Assert.DoesNotContain(Wiersze(p, "GridView_Blokowanie_PPo"), Function(w) w(0).StartsWith("2035"))
        Finally
            ' Lock rows the lock-all created outside the test year are removed, and rows that were
            ' open before are reopened. Test-year rows are left alone.
            Baza.Tabela("DELETE FROM JK_Pbo WHERE Pbo_ID > " & ostatni & " AND Pbo_Rok <> 2035")
            If otwarte.Count > 0 Then Baza.Tabela("UPDATE JK_Pbo SET Pbo_Blokada = 0 WHERE Pbo_Rok <> 2035 AND Pbo_ID IN (" & String.Join(",", otwarte) & ")")
        End Try
    End Sub

    ' A user who is no manager gets no columns; hiding the ID column used to fail on the empty list.
    <Fact>
    Public Sub Uzytkownik_bez_uprawnien_kierownika_otwiera_listy_bez_bledu()
        Dim login = "T35_" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
        ' Upper-case hex SHA1 of the UTF-8 password with the dashes removed, the stored form that
        ' LogowanieTests also checks for.
        Dim sha1 = BitConverter.ToString(System.Security.Cryptography.SHA1.Create().ComputeHash(Text.Encoding.UTF8.GetBytes("Start#2035"))).Replace("-", "")
        ' By the mapping above, ParamT_1 '1' makes this user an Oceniany. ParamT_8 names the
        ' employee, and Param_1 0 keeps the user in the lists.
        Baza.Tabela("INSERT INTO JK_Operatorzy (Aplikacja, Operator, Haslo, Param_1, Param_9, ParamT_1, ParamT_4, ParamT_8) VALUES " &
                    "(N'JK_WWW_Pulpit_Premiowy', N'" & login & "', N'" & sha1 & "', 0, 0, '1', N'[P005] Lewandowski Piotr', '5')")
        Dim p As New Przegladarka()
        p.Zaloguj(login, "Start#2035")
        p.Otworz("Knf.aspx")
        For Each pokaz In {"CheckBox_Pokaz_Premie", "CheckBox_Pokaz_Potracenia", "CheckBox_Pokaz_Userow"}
            p.Zdarzenie(pokaz, "", pokaz, "on")
        Next
        ' After all three panels open, the browser must still be on Knf.aspx and no ID column
        ' header may be rendered.
        Assert.EndsWith("/Knf.aspx", p.Url)
        Assert.DoesNotContain(">ID<", p.Html)
        ' Param_1 = 1 takes the user out of the lists, matching the Param_1 = 0 filter used above.
        Baza.Tabela("UPDATE JK_Operatorzy SET Param_1 = 1 WHERE Operator = N'" & login & "'")
    End Sub

    ' Signs in as ADMIN and opens Knf.aspx with one "Pokaż" box ticked.
    Private Shared Function Knf(pokaz As String) As Przegladarka
        Dim p As New Przegladarka()
        p.Zaloguj("ADMIN", "Admin#2026")
        ' Reaches the page through the menu button, then ticks the box with a postback that uses
        ' the box itself as the event target.
        p.Kliknij("Button_KNF")
        p.Zdarzenie(pokaz, "", pokaz, "on")
        Return p
    End Function

    ' Cell texts of a grid's rows, the header row first.
    Friend Shared Function Wiersze(p As Przegladarka, siatka As String) As List(Of String())
        ' Takes the element whose id ends with "_" plus the grid name, up to the first </table>.
        ' Only rows written as a bare <tr> are matched.
        Dim tabela = Regex.Match(p.Html, "id=""[^""]*_" & siatka & """.*?</table>", RegexOptions.Singleline).Value
        ' Cells are td or th with their tags stripped, entities decoded, text trimmed and
        ' non-breaking spaces removed, so a cell holding only a control gives an empty string.
        Return Regex.Matches(tabela, "<tr>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().Select(
            Function(w) Regex.Matches(w.Groups(1).Value, "<t[dh][^>]*>(.*?)</t[dh]>", RegexOptions.Singleline).Cast(Of Match)().Select(
                Function(k) WebUtility.HtmlDecode(Regex.Replace(k.Groups(1).Value, "<[^>]+>", "")).Trim().Replace(ChrW(160), "")).ToArray()).ToList()
    End Function

    ' The data-row index (as in "E$i") of the row holding tekst, -1 if none.
    Friend Shared Function Wiersz(p As Przegladarka, siatka As String, tekst As String) As Integer
        Dim i = Wiersze(p, siatka).FindIndex(Function(w) w.Contains(tekst))
        ' Position 0 is the header, so a match at list position 2 becomes data-row index 1, as
        ' posted in "E$1".
        Return If(i < 0, -1, i - 1)
    End Function

    ' Name (from the grid on) of a row's button, the row picked by its month and shop code.
    Private Shared Function Przycisk(p As Przegladarka, siatka As String, miesiac As String, salon As String, id As String) As String
        Dim tabela = Regex.Match(p.Html, "id=""[^""]*_" & siatka & """.*?</table>", RegexOptions.Singleline).Value
        ' The row is found by its month cell, any second cell and a third cell ending in
        ' "/<shop>/", for example F/SIEC/PN/GDA/ for GDA.
        Dim w = Regex.Match(tabela, "<td>" & miesiac & "</td><td>[^<]*</td><td>[^<]*/" & salon & "/</td>.*?</tr>", RegexOptions.Singleline).Value
        ' Returns the name attribute from the grid id onwards, dropping the page prefix. The
        ' result is empty when no row or button matched.
        Return Regex.Match(w, "name=""[^""]*\$(" & siatka & "\$[^""]*\$" & id & ")""").Groups(1).Value
    End Function

    Private Shared Sub Wpis(typ As Integer, data As String, salon As String)
        ' Uses value 5, person 3, reason 0 and operator 1. The region is the PN path, and the shop
        ' is that path plus the code.
        Baza.Tabela("INSERT INTO JK_Pe (Pe_Typ, Pe_Powod, Pe_Data, Pe_Wartosc, Pe_Osoba, Pe_Opis, Pe_Operator, Pe_Region, Pe_Salon, Pe_Archiwalny) " &
                    "VALUES (" & typ & ", 0, '" & data & "', 5, 3, N'Test35', 1, N'F/SIEC/PN/', N'F/SIEC/PN/" & salon & "/', 0)")
    End Sub

    ' Pbo_Blokada of the 2035 lock row (Pbo_Typ 1 deductions, 2 bonuses) of a month, "" if none.
    Private Shared Function Pbo(typ As Integer, miesiac As Integer) As String
        ' Newest row first, so after a lock and an unlock the latest state is read. If(..., "")
        ' turns "no row" into an empty string before ToString.
        Return If(Baza.Wartosc("SELECT Pbo_Blokada FROM JK_Pbo WHERE Pbo_Rok = 2035 AND Pbo_Typ = " & typ & " AND Pbo_Miesiac = " & miesiac &
                               " ORDER BY Pbo_ID DESC"), "").ToString()
    End Function

End Class
