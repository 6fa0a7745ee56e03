' Totals the funding for one region, year and quarter, charts JK_Pe values and counts per person,
' and edits one JK_Pr record per person in GridView_Premie. Every filter choice lives in Session.
' Each handler writes its choice, sets Analizy2_Load to True and redirects back, and Page_Load
' rebuilds the page only while that flag is True, then clears it. Ordinary postbacks, such as the
' save button, therefore skip the rebuild, and the grid keeps the values posted from the browser.
' Queries are built as text and passed to Tabela_Select, Tabela_WykonajPolecenie and
' Tabela_Insert, with Sql_Tekst doubling quotes in text values.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing

Public Class Analizy2
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Every request runs the login check, works out the quarter's month list and picks the name
    ''' format. The queries and control bindings run only inside the Analizy2_Load block.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Sends the user to the login page when no user ID is stored or it is 0. Response.Redirect
        ' ends the request here, so nothing below runs for such a visitor.
        If Session("Użytkownik_ID") = 0 Or IsNothing(Session("Użytkownik_ID")) = True Then
            Response.Redirect("Logowanie.aspx")
        End If
        Master.FindControl("Button_KNF").Visible = False

        Dim sql_MONTH_Pe_Data, sql_Pr_Osoba, sqlcommand, sql_tabela As String
        sql_MONTH_Pe_Data = ""
        ' Maps quarter index 0 to 3 onto its three month numbers for the "in (...)" filters. The
        ' quarter default is filled in first, so a first visit uses the overview's quarter.
        If IsNothing(Session("Analizy2_Dodaj_Kwartal")) = True Then Session("Analizy2_Dodaj_Kwartal") = Session("Przeglad_Kwartal")
        Select Case Session("Analizy2_Dodaj_Kwartal")
            Case 0
                sql_MONTH_Pe_Data = "1, 2, 3"
            Case 1
                sql_MONTH_Pe_Data = "4, 5, 6"
            Case 2
                sql_MONTH_Pe_Data = "7, 8, 9"
            Case 3
                sql_MONTH_Pe_Data = "10, 11, 12"
        End Select

        ' The name-display flag defaults to False, so the test below and the CheckBox1 binding
        ' always see a Boolean.
        If IsNothing(Session("Analizy2_Checked_Nazwisko")) = True Then
            Session("Analizy2_Checked_Nazwisko") = False
        End If

        ' sql_Pr_Osoba is pasted into every Pracidx subquery below. By default a person shows as
        ' PRI_Kod. With the name flag on, a person shows as "[PRI_Kod] PRI_Nazwisko PRI_Imie1",
        ' with trailing blanks cut by RTRIM.
        sql_Pr_Osoba = " PRI_Kod "
        If Session("Analizy2_Checked_Nazwisko") Then
            sql_Pr_Osoba = " '[' + PRI_Kod + '] ' + RTRIM(PRI_Nazwisko) + ' ' + RTRIM(PRI_Imie1) "
        End If

        ' This rebuild block runs only after a handler has set Analizy2_Load and redirected back,
        ' and it ends by clearing the flag. A postback that does not redirect, such as saving,
        ' skips it, so GridView_Premie keeps its posted values for the save handler.
        If Session("Analizy2_Load") = True Then

            ' The year falls back to the overview page's year the first time. The text box is
            ' always refilled from the session, so after TextBox_Rok_TextChanged rejects a value,
            ' the old year reappears.
            If IsNothing(Session("Analizy2_Dodaj_Rok")) = True Then
                Session("Analizy2_Dodaj_Rok") = Session("Przeglad_Rok")
            End If
            TextBox_Rok.Text = Session("Analizy2_Dodaj_Rok")

            If IsNothing(Session("Analizy2_Dodaj_Kwartal")) = True Then
                Session("Analizy2_Dodaj_Kwartal") = Session("Przeglad_Kwartal")
            End If
            DropDownList_Kwartal.SelectedIndex = Session("Analizy2_Dodaj_Kwartal")

            If IsNothing(Session("Analizy2_Dodaj_Data")) = True Then
                Session("Analizy2_Dodaj_Data") = Format(Now, "yyyy-MM-dd")
            End If

            ' Regions are the CDN.Centra rows at CNT_Poziom 3 from the FIRMA connection, ordered
            ' by CNT_Kod. Each item's value is CNT_AdresWezla, which the later queries use as a
            ' LIKE prefix to reach the salons and records whose address starts with it.
            DropDownList_Region.DataSource = Tabela_Select("CNT_Nazwa as [Nazwa], CNT_AdresWezla ", "CDN.Centra", "CNT_Poziom = 3", "CNT_Kod", "FIRMA")
            DropDownList_Region.DataTextField = "nazwa"
            DropDownList_Region.DataValueField = "CNT_AdresWezla"
            DropDownList_Region.DataBind()

            ' The stored region must be one of the bound CNT_AdresWezla values, because
            ' SelectedValue rejects a value that is not in the list.
            If IsNothing(Session("Analizy2_Region")) = True Then
                Session("Analizy2_Region") = Session("Przeglad_Region")
            End If
            DropDownList_Region.SelectedValue = Session("Analizy2_Region")

            ' Only users with Button_KNF or Button_Kontrolny who also have Button_Kierownik may
            ' switch region. Everyone else stays on the stored region.
            If Session("Button_KNF") Or Session("Button_Kontrolny") Then
                DropDownList_Region.Enabled = Session("Button_Kierownik")
            Else
                DropDownList_Region.Enabled = False
            End If

            CheckBox1.Checked = Session("Analizy2_Checked_Nazwisko")

            ' A save that left a row unsaved is reported once, on the rebuild after its redirect.
            CustomValidator_Zapis.IsValid = Session("Analizy2_Zapis_Niepowodzenie") <> True
            Session("Analizy2_Zapis_Niepowodzenie") = False

            Dim dt_Salony_Count, dt_Zs, dt_Zs_Niestandardowe, dt_Potracenia, dt_Podstawowe As New DataTable

            ' Label7 counts salons, meaning the CNT_Poziom 4 centres whose CNT_AdresWezla starts
            ' with the region's address. A count query yields one row, so the else branch is only
            ' a guard.
            dt_Salony_Count = Tabela_Select("count(CNT_Nazwa) as ile", "CDN.Centra", "CNT_AdresWezla like '" & Sql_Tekst(Session("Analizy2_Region")) & "%' and CNT_Poziom = 4", "", "FIRMA")
            If dt_Salony_Count.Rows.Count > 0 Then
                Label7.Text = dt_Salony_Count.Rows(0)("ile")
            Else
                Label7.Text = 0
            End If

            'zasilenie fixe
            dt_Zs = Tabela_Select("isnull(sum(Zs_Bazowa),0) as [Zs_Bazowa]",
                                       "JK_Zs",
                                       "(Zs_Salon like '" & Sql_Tekst(Session("Analizy2_Region")) & "%') AND (Zs_rok= " & Session("Analizy2_Dodaj_Rok") & " and Zs_miesiac in (" & sql_MONTH_Pe_Data.Replace(";", ",") & "))",
                                       "",
                                       "WWW")
            ' Label2 sums Zs_Bazowa over the JK_Zs rows whose Zs_Salon starts with the region, in
            ' the chosen year and the quarter's three months. ISNULL turns an empty set into 0.
            ' The "# ### ##0" format rounds to a whole number and groups digits with spaces, which
            ' Label5 strips again before adding.
            If dt_Zs.Rows.Count > 0 Then
                Label2.Text = Format(dt_Zs.Rows(0)("Zs_Bazowa"), "# ### ##0")
            Else
                Label2.Text = 0
            End If

            ' zasilenie niestandardowe
            dt_Zs_Niestandardowe = Tabela_Select("isnull(sum(Zs_Niestandardowe),0) as [Zs_Niestandardowe]",
                                                  "JK_Zs",
                                                  "(Zs_Salon like '" & Sql_Tekst(Session("Analizy2_Region")) & "%') AND (Zs_rok= " & Session("Analizy2_Dodaj_Rok") & " and Zs_miesiac in (" & sql_MONTH_Pe_Data.Replace(";", ",") & "))",
                                                  "",
                                                  "WWW")
            ' Label6 is the same sum taken over Zs_Niestandardowe, with the same salon, year and
            ' month filter.
            If dt_Zs_Niestandardowe.Rows.Count > 0 Then
                Label6.Text = Format(dt_Zs_Niestandardowe.Rows(0)("Zs_Niestandardowe"), "# ### ##0")
            Else
                Label6.Text = 0
            End If

            'potracenia
            dt_Potracenia = Tabela_Select("isnull(sum(Pe_Wartosc),0) as [Pe_Wartosc]",
                                        "JK_Pe",
                                        IIf(Session("Button_Kierownik") Or Session("Button_KNF") Or Session("Button_Kontrolny"), " (Pe_Region = '" & Sql_Tekst(DropDownList_Region.SelectedValue.Trim) & "') and ", "") & " (Pe_Typ =2) " &
                                        "and (Year(Pe_Data)= " & Session("Analizy2_Dodaj_Rok") & " and Month(Pe_Data) in (" & sql_MONTH_Pe_Data.Replace(";", ",") & ")) " &
                                        IIf(Session("Button_Kierownik") = False And Session("Button_KNF") = False, " and Pe_Osoba = " & Session("Użytkownik_Optima_Operator"), ""),
                                        "",
                                        "WWW")

            ' The Pe_Typ 2 total is filtered differently from the two sums above. For Kierownik,
            ' KNF or Kontrolny users, Pe_Region must equal the selected dropdown value exactly
            ' rather than start with it; other users get no region filter. Unless the user is
            ' Kierownik or KNF, only rows whose Pe_Osoba is the user's own
            ' Użytkownik_Optima_Operator count. A Kontrolny-only user therefore gets both filters.
            If dt_Potracenia.Rows.Count > 0 Then
                Label_Z_Potracenia.Text = Format(dt_Potracenia.Rows(0)("Pe_Wartosc"), "# ### ##0")
            Else
                Label_Z_Potracenia.Text = 0
            End If

            ' Label4 adds a fixed 0 to the total.
            Label4.Text = 0

            ' Label5 is the available total. Spaces are removed from each label before CInt, then
            ' the four values are added and reformatted: for example, 12 000 + 3 000 + 500 + 0
            ' gives 15 500.
            Label5.Text = Format(CInt(Label2.Text.Replace(" ", "")) + CInt(Label6.Text.Replace(" ", "")) + CInt(Label_Z_Potracenia.Text.Replace(" ", "")) + CInt(Label4.Text.Replace(" ", "")), "# ### ##0")

            'wykres fixe
            Chart1.DataSource = Tabela_Select("SUM(Pe_Wartosc) AS Pe_Wartosc, (SELECT     TOP (1) " & sql_Pr_Osoba & " AS Expr1 FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx WHERE      (PRI_PraId = JK_Pe.Pe_Osoba)) AS Pe_Osoba",
                                              "JK_Pe",
                                              " Pe_Region like '" & Sql_Tekst(Session("Analizy2_Region")) & "%' and (Pe_Typ = 1) and (year(PE_Data) = " & Session("Analizy2_Dodaj_Rok") & ") and " _
                                            & "(" & IIf(False, "month(Pe_Data) = ", "month(Pe_Data) in (" & sql_MONTH_Pe_Data & "))") & " GROUP BY Pe_Osoba",
                                              "SUM(Pe_Wartosc)  DESC",
                                              "WWW")

            ' Chart1 has one column per Pe_Osoba: the sum of Pe_Wartosc for Pe_Typ 1 in the region
            ' prefix, year and quarter, largest first. The label comes from a TOP (1) subquery
            ' into CDN.Pracidx in the database named by My.Settings._Serwer_BazaFirmowa, so it
            ' follows the name flag. GROUP BY rides at the end of the condition text. IIf(False,
            ' ...) always takes the month list, whose "))" closes both the IN list and the bracket
            ' opened before it.
            With Chart1.Series("Series1")
                .ChartType = DataVisualization.Charting.SeriesChartType.Column
                .Item("DrawingStyle") = "Emboss"
                .XValueMember = "Pe_Osoba"
                .YValueMembers = "Pe_Wartosc"
                .IsValueShownAsLabel = False
            End With
            Chart1.DataBind()

            'wykres ilość fixe
            Chart2.DataSource = Tabela_Select("COUNT(JK_Pe.Pe_Powod) AS Pe_Powod, (SELECT     TOP (1) " & sql_Pr_Osoba & " AS Expr1 FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx WHERE      (PRI_PraId = JK_Pe.Pe_Osoba)) AS Pe_Osoba",
                                              "JK_Pe",
                                              " Pe_Region like '" & Sql_Tekst(Session("Analizy2_Region")) & "%' and (Pe_Typ = 1) and (year(PE_Data) = " & Session("Analizy2_Dodaj_Rok") & ") and " _
                                            & "(" & IIf(False, "month(Pe_Data) = ", "month(Pe_Data) in (" & sql_MONTH_Pe_Data & "))") & " GROUP BY Pe_Osoba",
                                              "COUNT(JK_Pe.Pe_Powod) DESC",
                                              "WWW")

            ' Chart2 uses Chart1's filter and grouping but counts Pe_Powod per person instead of
            ' summing values, and orders by that count.
            With Chart2.Series("Series1")
                .ChartType = DataVisualization.Charting.SeriesChartType.Column
                .Item("DrawingStyle") = "Emboss"
                .XValueMember = "Pe_Osoba"
                .YValueMembers = "Pe_Powod"
                .IsValueShownAsLabel = False
            End With
            Chart2.DataBind()

            'wykres krajowy niestandardowy

            Chart3.DataSource = Tabela_Select("SUM(Pe_Wartosc) AS Pe_Wartosc, (SELECT     TOP (1) " & sql_Pr_Osoba & " AS Expr1 FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx WHERE      (PRI_PraId = JK_Pe.Pe_Osoba)) AS Pe_Osoba",
                                              "JK_Pe",
                                              " Pe_Region like '" & Sql_Tekst(Session("Analizy2_Region")) & "%' and (Pe_Typ = 2) and (year(PE_Data) = " & Session("Analizy2_Dodaj_Rok") & ") and " _
                                            & "(" & IIf(False, "month(Pe_Data) = ", "month(Pe_Data) in (" & sql_MONTH_Pe_Data & "))") & " GROUP BY Pe_Osoba",
                                              "SUM(Pe_Wartosc)  DESC",
                                              "WWW")

            ' Chart3 repeats Chart1's value sums for Pe_Typ 2 and draws its columns in red.
            With Chart3.Series("Series1")
                .ChartType = DataVisualization.Charting.SeriesChartType.Column
                .Item("DrawingStyle") = "Emboss"
                .XValueMember = "Pe_Osoba"
                .YValueMembers = "Pe_Wartosc"
                .IsValueShownAsLabel = False
                .Color = Drawing.Color.Red
            End With
            Chart3.DataBind()

            'wykres krajowy ilość niestandardowy

            Chart4.DataSource = Tabela_Select("COUNT(JK_Pe.Pe_Powod) AS Pe_Powod, (SELECT     TOP (1) " & sql_Pr_Osoba & " AS Expr1 FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx WHERE      (PRI_PraId = JK_Pe.Pe_Osoba)) AS Pe_Osoba",
                                              "JK_Pe",
                                              " Pe_Region like '" & Sql_Tekst(Session("Analizy2_Region")) & "%' and (Pe_Typ = 2) and (year(PE_Data) = " & Session("Analizy2_Dodaj_Rok") & ") and " _
                                            & "(" & IIf(False, "month(Pe_Data) = ", "month(Pe_Data) in (" & sql_MONTH_Pe_Data & "))") & " GROUP BY Pe_Osoba",
                                              "COUNT(JK_Pe.Pe_Powod) DESC",
                                              "WWW")

            ' Chart4 counts Pe_Powod per person for Pe_Typ 2, drawn in red like Chart3.
            With Chart4.Series("Series1")
                .ChartType = DataVisualization.Charting.SeriesChartType.Column
                .Item("DrawingStyle") = "Emboss"
                .XValueMember = "Pe_Osoba"
                .YValueMembers = "Pe_Powod"
                .IsValueShownAsLabel = False
                .Color = Drawing.Color.Red
            End With
            Chart4.DataBind()


            ' Chart width follows the stored CheckBox3 choice. Anything other than True, including
            ' a missing value, gives 500 pixels and writes False back, so the session holds a
            ' Boolean.
            If Session("Analizy2_Checked_Duze_Wykresy") = True Then
                CheckBox3.Checked = True
                Chart1.Width = 1000
                Chart2.Width = 1000
                Chart3.Width = 1000
                Chart4.Width = 1000
            Else
                Session("Analizy2_Checked_Duze_Wykresy") = False
                CheckBox3.Checked = False
                Chart1.Width = 500
                Chart2.Width = 500
                Chart3.Width = 500
                Chart4.Width = 500
            End If

            'bazowe z zaznaczonymi osobami

            sqlcommand = ""
            ' The first query gives, per person row, the Kwota_Zatw and Kwota_NieZatw totals from
            ' JK_Pr. It feeds the used-funds labels and is also the source of the person checkbox
            ' list.
            sqlcommand = sqlcommand & "Pe_Osoba,  Osoba, "

            ' Kwota_Zatw sums Pr_Kwota over rows with Pr_Zatw 1 and Pr_Odrzucone 0 for the row's
            ' region, year and quarter. It has no person filter, so every row of the same region
            ' carries the same total. ISNULL gives 0 when nothing matches.
            sqlcommand = sqlcommand & "ISNULL ((SELECT     SUM(Pr_Kwota) AS Expr1 " &
                                             "FROM         JK_Pr " &
                                             "WHERE     (Pr_Zatw = 1) AND (Pr_Odrzucone = 0) AND (Pr_Region = derivedtbl_1.Pe_Region) AND (Pr_Rok = derivedtbl_1.Rok) AND " &
                                                       " (Pr_Kwartal = derivedtbl_1.Miesiac)), 0) AS Kwota_Zatw, "

            ' Kwota_NieZatw is the same region-wide sum, taken over rows with Pr_Zatw 0 and
            ' Pr_Odrzucone 0.
            sqlcommand = sqlcommand & "ISNULL ((SELECT     SUM(Pr_Kwota) AS Expr1 " &
                                         "FROM         JK_Pr AS JK_Pr_1 " &
                                         "WHERE     (Pr_Zatw = 0) AND (Pr_Odrzucone = 0) AND (Pr_Region = derivedtbl_1.Pe_Region) AND (Pr_Rok = derivedtbl_1.Rok) AND " &
                                                    " (Pr_Kwartal = derivedtbl_1.Miesiac)), 0) AS Kwota_NieZatw"

            ' One row per person, year, quarter and region; Miesiac carries the quarter 1 to 4, as
            ' Pr_Kwartal stores it.
            sql_tabela = "(SELECT     Pe_Osoba, Pe_Region, YEAR(Pe_Data) AS Rok, DATEPART(quarter, Pe_Data) AS Miesiac, (SELECT     TOP (1) " & sql_Pr_Osoba &
                         " AS Expr1 FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx"


            Dim sql_warunek As String
            ' This condition text completes the derived table begun in sql_tabela. It opens with
            ' the Pracidx subquery's filter and closes the Osoba column. It then reads JK_Pe rows
            ' of type 1 or 2 in the year, the quarter's months and the region prefix, groups them
            ' per person, year, quarter and region, and names the result derivedtbl_1.
            sql_warunek = "(PRI_PraId = JK_Pe.Pe_Osoba)) AS Osoba FROM JK_Pe WHERE (Pe_Typ = 1 OR Pe_Typ = 2)  " _
                           & "AND (YEAR(Pe_Data) = " & Session("Analizy2_Dodaj_Rok") & ") AND (" &
                           IIf(False, "month(Pe_Data) = ", "month(Pe_Data) in (" & sql_MONTH_Pe_Data & "))") & " AND (Pe_Region LIKE '" & Sql_Tekst(Session("Analizy2_Region")) & "%') " _
                           & "GROUP BY Pe_Osoba, YEAR(Pe_Data), DATEPART(quarter, Pe_Data), Pe_Region) AS derivedtbl_1"

            Dim sql_sort As String = ("osoba")
            ' Rows are sorted by the Osoba display text, so the order follows the name flag.
            dt_Podstawowe = Tabela_Select(sqlcommand, sql_tabela, sql_warunek, sql_sort, "WWW")

            'wpisanie danych bazowych i ilość dostępnych środków
            Label_B_dostepny.Text = Format(CDbl(Label5.Text.Replace(" ", "").Replace(",", ".")), "# ### ##0")
            ' Row 0's Kwota_Zatw stands for the region total, since that column ignores the
            ' person. Label_B_dostepny1 is Label5 minus that total: with 15 500 available and 16
            ' 000 approved it shows -500, and both it and Label_B_wykozystany turn red. With no
            ' rows, the used amounts are 0 and all of Label5 remains available.
            If dt_Podstawowe.Rows.Count > 0 Then
                Label_B_wykozystany.Text = Format(dt_Podstawowe.Rows(0)("Kwota_Zatw"), "# ### ##0")

                If dt_Podstawowe.Rows(0)("Kwota_Zatw") > CDbl(Label5.Text.Replace(" ", "").Replace(",", ".")) Then Label_B_wykozystany.ForeColor = Drawing.Color.Red

                Label_B_wykozystany_NZ.Text = Format(dt_Podstawowe.Rows(0)("Kwota_NieZatw"), "# ### ##0")
                Label_B_dostepny1.Text = Format(CDbl(Label5.Text.Replace(",", ".").Replace(" ", "")) - dt_Podstawowe.Rows(0)("Kwota_Zatw"), "# ### ##0")
                If CDbl(Label5.Text.Replace(",", ".").Replace(" ", "")) - dt_Podstawowe.Rows(0)("Kwota_Zatw") < 0 Then Label_B_dostepny1.ForeColor = Drawing.Color.Red
            Else
                Label_B_wykozystany.Text = Format(0, "# ### ##0")
                Label_B_wykozystany_NZ.Text = Format(0, "# ### ##0")
                Label_B_dostepny1.Text = Format(CDbl(Label5.Text.Replace(",", ".").Replace(" ", "")), "# ### ##0")
            End If

            ' Index 1 means "selected people". The checkbox list is bound to dt_Podstawowe, one
            ' item per person, year, quarter and region row. Saved IDs are matched against item
            ' values after trimming.
            If Session("Analizy2_RadioButtonList_Osoby") = 1 Then
                RadioButtonList_Osoby.SelectedIndex = 1
                CheckBoxList_Wybrane_Osoby.DataSource = dt_Podstawowe
                CheckBoxList_Wybrane_Osoby.DataTextField = "Osoba"
                CheckBoxList_Wybrane_Osoby.DataValueField = "Pe_Osoba"
                CheckBoxList_Wybrane_Osoby.DataBind()

                If Session("Analizy2_CheckBoxList_Wybrane_Osoby").ToString.Trim <> "" Then

                    Dim var_Analizy2_CheckBoxList_Wybrane_Osoby() As String
                    ' Splitting on "," leaves a leading space on every ID after the first. The
                    ' Trim in the comparison below removes it, and each item is ticked on its
                    ' first matching ID.
                    var_Analizy2_CheckBoxList_Wybrane_Osoby = Session("Analizy2_CheckBoxList_Wybrane_Osoby").ToString.Trim.Split(",")

                    For Each i As ListItem In CheckBoxList_Wybrane_Osoby.Items
                        For Each j As String In var_Analizy2_CheckBoxList_Wybrane_Osoby
                            If i.Value.Trim = j.Trim Then
                                i.Selected = True
                                Exit For
                            End If
                        Next
                    Next
                End If
                ' The refresh button shows only in selected-people mode, since it reads the
                ' checkbox list.
                Button_Odswiez_Zasilenie.Visible = True
            Else
                ' Any value other than 1, including a missing one, means all people. The session
                ' is normalised to 0, and the checkbox list and refresh button are hidden.
                Session("Analizy2_RadioButtonList_Osoby") = 0
                RadioButtonList_Osoby.SelectedIndex = 0
                CheckBoxList_Wybrane_Osoby.DataSource = Nothing
                CheckBoxList_Wybrane_Osoby.Visible = False
                Button_Odswiez_Zasilenie.Visible = False
            End If

            ' Makes sure the selection string exists before the grid query below calls ToString on
            ' it.
            If IsNothing(Session("Analizy2_CheckBoxList_Wybrane_Osoby")) = True Then
                Session("Analizy2_CheckBoxList_Wybrane_Osoby") = ""
            End If

            ' The second query feeds GridView_Premie with one row per person, region, year and
            ' quarter, plus that person's own JK_Pr fields. Each correlated subquery matches
            ' region, year, quarter and person exactly and returns a single value. JK_Pr must
            ' therefore hold at most one row per such key, or SQL Server raises an error.
            sqlcommand = ""
            sqlcommand = sqlcommand & "Pe_Osoba, Pe_Region, Rok, Miesiac, Osoba, "

            sqlcommand = sqlcommand & "ISNULL((SELECT     Pr_Kwota  " &
                                            "FROM         JK_Pr " &
                                            "WHERE     (Pr_Region = derivedtbl_1.Pe_Region) AND (Pr_Rok = derivedtbl_1.Rok) AND (Pr_Kwartal = derivedtbl_1.Miesiac) AND " &
                                                     " (Pr_Osoba = derivedtbl_1.Pe_Osoba)), 0) AS Kwota,"

            ' When a person has no JK_Pr row yet, text columns default to a single space and flags
            ' to 0, so the grid shows amount 0 and unticked boxes.
            sqlcommand = sqlcommand & "ISNULL((SELECT     Pr_Opis " &
                                             "FROM          JK_Pr AS JK_Pr_3 " &
                                             "WHERE      (Pr_Region = derivedtbl_1.Pe_Region) AND (Pr_Rok = derivedtbl_1.Rok) AND (Pr_Kwartal = derivedtbl_1.Miesiac) AND " &
                                                      " (Pr_Osoba = derivedtbl_1.Pe_Osoba)), ' ') AS Opis,"

            sqlcommand = sqlcommand & "ISNULL((SELECT     Pr_Zatw " &
                                             "FROM          JK_Pr AS JK_Pr_2 " &
                                             "WHERE      (Pr_Region = derivedtbl_1.Pe_Region) AND (Pr_Rok = derivedtbl_1.Rok) AND (Pr_Kwartal = derivedtbl_1.Miesiac) AND " &
                                                      " (Pr_Osoba = derivedtbl_1.Pe_Osoba)), 0) AS Zatw,"

            sqlcommand = sqlcommand & "ISNULL((SELECT     Pr_Wys " &
                                             "FROM          JK_Pr AS JK_Pr_1 " &
                                             "WHERE      (Pr_Region = derivedtbl_1.Pe_Region) AND (Pr_Rok = derivedtbl_1.Rok) AND (Pr_Kwartal = derivedtbl_1.Miesiac) AND " &
                                                      " (Pr_Osoba = derivedtbl_1.Pe_Osoba)), 0) AS Wys,"

            sqlcommand = sqlcommand & "ISNULL((SELECT     Pr_Odrzucone " &
                                         "FROM          JK_Pr AS JK_Pr_1 " &
                                         "WHERE      (Pr_Region = derivedtbl_1.Pe_Region) AND (Pr_Rok = derivedtbl_1.Rok) AND (Pr_Kwartal = derivedtbl_1.Miesiac) AND " &
                                                  " (Pr_Osoba = derivedtbl_1.Pe_Osoba)), 0) AS Odrzucone,"

            sqlcommand = sqlcommand & "ISNULL((SELECT     Pr_Uwagi " &
                                         "FROM          JK_Pr AS JK_Pr_1 " &
                                         "WHERE      (Pr_Region = derivedtbl_1.Pe_Region) AND (Pr_Rok = derivedtbl_1.Rok) AND (Pr_Kwartal = derivedtbl_1.Miesiac) AND " &
                                                  " (Pr_Osoba = derivedtbl_1.Pe_Osoba)), ' ') AS Uwagi"

            ' This starts the same derived table as the first query, so sql_warunek must again
            ' finish it.
            sql_tabela = "(SELECT     Pe_Osoba, Pe_Region, YEAR(Pe_Data) AS Rok, DATEPART(quarter, Pe_Data) AS Miesiac, (SELECT     TOP (1) " & sql_Pr_Osoba & " AS Expr1 FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx"

            ' A saved selection such as "12, 40" becomes "and Pe_Osoba in (12, 40)". An empty
            ' selection in selected-people mode adds "1=0", so the grid stays empty until people
            ' are ticked and refreshed. Otherwise every person in the region prefix is listed.
            sql_warunek = "(PRI_PraId = JK_Pe.Pe_Osoba)) AS Osoba FROM JK_Pe WHERE (Pe_Typ = 1 OR Pe_Typ = 2) " & IIf(Session("Analizy2_CheckBoxList_Wybrane_Osoby").ToString.Trim <> "", " and Pe_Osoba in (" & Session("Analizy2_CheckBoxList_Wybrane_Osoby") & ") ", IIf(Session("Analizy2_RadioButtonList_Osoby") = 1, " and 1=0 ", "")) _
                 & " AND (YEAR(Pe_Data) = " & Session("Analizy2_Dodaj_Rok") & ") AND (" &
                IIf(False, "month(Pe_Data) = ", "month(Pe_Data) in (" & sql_MONTH_Pe_Data & "))") & " AND (Pe_Region LIKE '" & Sql_Tekst(Session("Analizy2_Region")) & "%') " _
                 & "GROUP BY Pe_Osoba, YEAR(Pe_Data), DATEPART(quarter, Pe_Data), Pe_Region) AS derivedtbl_1"
            sql_sort = "osoba"
            Dim dt As DataTable = Tabela_Select(sqlcommand, sql_tabela, sql_warunek, sql_sort, "WWW")

            GridView_Premie.DataSource = dt
            GridView_Premie.DataBind()

            ' The last eight columns are hidden only after DataBind, so
            ' GridView_Premie_RowDataBound has already copied their cell text into each row's
            ' template controls. The save handler reads the person ID from the last of these
            ' columns.
            GridView_Premie.Columns(GridView_Premie.Columns.Count - 1).Visible = False
            GridView_Premie.Columns(GridView_Premie.Columns.Count - 2).Visible = False
            GridView_Premie.Columns(GridView_Premie.Columns.Count - 3).Visible = False
            GridView_Premie.Columns(GridView_Premie.Columns.Count - 4).Visible = False
            GridView_Premie.Columns(GridView_Premie.Columns.Count - 5).Visible = False
            GridView_Premie.Columns(GridView_Premie.Columns.Count - 6).Visible = False
            GridView_Premie.Columns(GridView_Premie.Columns.Count - 7).Visible = False
            GridView_Premie.Columns(GridView_Premie.Columns.Count - 8).Visible = False

            Session("Analizy2_Load") = False
        End If

        ' Focus goes to the quarter list on every request, whether the page was rebuilt or not.
        DropDownList_Kwartal.Focus()
    End Sub

    ''' <summary>
    ''' Returns to the overview page, asking it to rebuild through Przeglad_Load and turning off
    ''' Analizy2_Edycja.
    ''' </summary>
    Protected Sub Button_Powrot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Powrot.Click

        Session("Analizy2_Edycja") = False
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")

    End Sub

    ''' <summary>
    ''' Each filter handler follows the same pattern: store the new choice in the session, set
    ''' Analizy2_Load and redirect. The fresh GET then rebuilds the page from session values instead
    ''' of view state.
    ''' </summary>
    Protected Sub DropDownList_Region_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_Region.SelectedIndexChanged
        Session("Analizy2_Region") = Me.DropDownList_Region.SelectedValue
        Session("Analizy2_Load") = True
        Response.Redirect("~/Analizy2.aspx")
    End Sub

    ''' <summary>
    ''' Stores the 0-based quarter index. Page_Load maps it to months, and the save handler adds 1
    ''' to get Pr_Kwartal.
    ''' </summary>
    Protected Sub DropDownList_Kwartal_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_Kwartal.SelectedIndexChanged
        Session("Analizy2_Dodaj_Kwartal") = Me.DropDownList_Kwartal.SelectedIndex
        Session("Analizy2_Load") = True
        Response.Redirect("~/Analizy2.aspx")
    End Sub

    ''' <summary>
    ''' Text that is not a whole number, such as "20x4", leaves the stored year unchanged, and the
    ''' rebuild writes that old year back into the box.
    ''' </summary>
    Protected Sub TextBox_Rok_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Rok.TextChanged
        Dim rok As Integer
        If Integer.TryParse(Me.TextBox_Rok.Text.Trim, rok) Then
            Session("Analizy2_Dodaj_Rok") = rok
        End If
        Session("Analizy2_Load") = True
        Response.Redirect("~/Analizy2.aspx")
    End Sub

    ''' <summary>
    ''' Joins the IDs of ticked items into a list such as "12, 40", keeping only values that parse
    ''' as Integer. The text later pasted into the IN filter therefore holds only digits and
    ''' separators. With no ticks the result is an empty string, which empties the grid in
    ''' selected-people mode.
    ''' </summary>
    Protected Sub Button_Odswiez_Zasilenie_Click(sender As Object, e As EventArgs) Handles Button_Odswiez_Zasilenie.Click
        Dim var_Analizy2_CheckBoxList_Wybrane_Osoby As String
        var_Analizy2_CheckBoxList_Wybrane_Osoby = ""
        For Each Li As ListItem In CheckBoxList_Wybrane_Osoby.Items
            If Li.Selected = True Then
                Dim id_Osoby As Integer
                If Integer.TryParse(Li.Value.Trim, id_Osoby) Then
                    var_Analizy2_CheckBoxList_Wybrane_Osoby = var_Analizy2_CheckBoxList_Wybrane_Osoby & IIf(var_Analizy2_CheckBoxList_Wybrane_Osoby.Trim <> "", ", ", "") & id_Osoby.ToString
                End If
            End If
        Next
        Session("Analizy2_CheckBoxList_Wybrane_Osoby") = var_Analizy2_CheckBoxList_Wybrane_Osoby

        Session("Analizy2_Load") = True
        Response.Redirect("~/Analizy2.aspx")
    End Sub

    ''' <summary>
    ''' Switching the name display changes sql_Pr_Osoba. On the rebuild the charts relabel, and the
    ''' checkbox list and grid resort by the new text.
    ''' </summary>
    Protected Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        Session("Analizy2_Checked_Nazwisko") = Me.CheckBox1.Checked
        Session("Analizy2_Load") = True
        Response.Redirect("~/Analizy2.aspx")
    End Sub

    ''' <summary>
    ''' Saves every grid row as one record keyed by region, year, quarter and person. It tries an
    ''' update first and inserts only when the update call returns 0. Each row runs in its own Try,
    ''' so a row whose amount or person ID fails to convert is skipped while the other rows are
    ''' still saved; such a row, or a failed insert, shows CustomValidator_Zapis on the rebuilt page.
    ''' </summary>
    Protected Sub Button_Zapisz_Zasilenie_Click(sender As Object, e As EventArgs) Handles Button_Zapisz_Zasilenie.Click

        For Each x As GridViewRow In GridView_Premie.Rows
            Try
                Dim TextBox1 As TextBox = CType(x.FindControl("TextBox1"), TextBox)
                ' RowDataBound shows the amount with a dot. Here the dot is turned into a comma
                ' for CDbl, and back into a dot when the value goes into the SQL text. Single
                ' quotes in the two text boxes are doubled for the N'...' literals.
                Dim TextBox1_text As Double = CDbl(TextBox1.Text.Replace(".", ","))
                Dim TextBox2 As TextBox = CType(x.FindControl("TextBox2"), TextBox)
                Dim TextBox2_text As String = TextBox2.Text.Replace("'", "''")
                Dim TextBox3 As TextBox = CType(x.FindControl("TextBox3"), TextBox)
                Dim TextBox3_text As String = TextBox3.Text.Replace("'", "''")

                ' These locals shadow the page's CheckBox1 and CheckBox3. CheckBox3 maps to
                ' Pr_Odrzucone, CheckBox1 to Pr_Zatw and CheckBox2 to Pr_Wys, each as 0 or 1.
                Dim CheckBox3 As CheckBox = CType(x.FindControl("CheckBox3"), CheckBox)
                Dim CheckBox3_checked As Integer = IIf(CheckBox3.Checked = True, 1, 0)
                Dim CheckBox1 As CheckBox = CType(x.FindControl("CheckBox1"), CheckBox)
                Dim CheckBox1_checked As Integer = IIf(CheckBox1.Checked = True, 1, 0)
                Dim CheckBox2 As CheckBox = CType(x.FindControl("CheckBox2"), CheckBox)
                Dim CheckBox2_checked As Integer = IIf(CheckBox2.Checked = True, 1, 0)

                ' The person ID comes from the hidden last cell. Text that is not a number throws
                ' here, and the Catch marks the save as failed.
                Dim Pe_Osoba As Integer = x.Cells(GridView_Premie.Columns.Count - 1).Text

                Dim Session_Analizy2_Region As String = Sql_Tekst(Session("Analizy2_Region"))
                Dim Session_Analizy2_Dodaj_Rok As Integer = Session("Analizy2_Dodaj_Rok")
                ' Pr_Kwartal runs 1 to 4 while the session stores the dropdown index 0 to 3, so
                ' index 2 is saved as quarter 3.
                Dim Session_Analizy2_Dodaj_Kwartal As Integer = Session("Analizy2_Dodaj_Kwartal") + 1

                ' The update matches rows whose Pr_Region starts with the session region, while
                ' the insert below stores the session region itself. Only a return value of 0 from
                ' the update leads to the insert.
                If Tabela_WykonajPolecenie("update JK_Pr set Pr_Kwota = " & TextBox1_text.ToString.Replace(",", ".") & ", Pr_Opis = N'" & TextBox2_text & "', Pr_Zatw = " & CheckBox1_checked & ", Pr_Wys = " & CheckBox2_checked & ", " &
                                           "Pr_Odrzucone = " & CheckBox3_checked & ", " &
                                           " Pr_Uwagi = N'" & TextBox3_text & "' " &
                                           "where Pr_Region like '" & Session_Analizy2_Region & "%' " &
                                               "and Pr_Rok = " & Session_Analizy2_Dodaj_Rok &
                                               " and Pr_Kwartal = " & Session_Analizy2_Dodaj_Kwartal &
                                               " and Pr_Osoba = " & Pe_Osoba, "WWW") = 0 Then

                    ' Pr_ID and JK_Pr are passed along with the statement, and a return value of 0
                    ' sets the failure flag.
                    If Tabela_Insert("INSERT INTO JK_Pr (Pr_Region, Pr_Rok, Pr_Kwartal, Pr_Osoba, Pr_Kwota, Pr_Opis, " &
                                  "Pr_Zatw, Pr_Wys, Pr_Odrzucone, Pr_Uwagi) " &
                                  "VALUES(N'" & Session_Analizy2_Region & "'," &
                                    Session_Analizy2_Dodaj_Rok & "," &
                                    Session_Analizy2_Dodaj_Kwartal & "," &
                                    Pe_Osoba & "," &
                                    TextBox1_text.ToString.Replace(",", ".") & ",N'" &
                                    TextBox2_text & "'," &
                                    CheckBox1_checked & "," &
                                    CheckBox2_checked & "," &
                                    CheckBox3_checked & ",N'" &
                                    TextBox3_text & "')", "Pr_ID", "JK_Pr", "WWW") = 0 Then Session("Analizy2_Zapis_Niepowodzenie") = True
                End If
            Catch ex As Exception
                Session("Analizy2_Zapis_Niepowodzenie") = True
            End Try
        Next

        ' The redirect rebuilds the grid from the database, so the user sees what was stored
        ' rather than what was typed.
        Session("Analizy2_Load") = True
        Response.Redirect("~/Analizy2.aspx")

    End Sub

    ''' <summary>
    ''' Fills each data row's template controls from the bound cells. Judged by where the save
    ''' handler writes each control, cell 1 is the name, 2 the amount, 3 Pr_Zatw, 4 Pr_Wys, 5
    ''' Pr_Opis, 6 Pr_Odrzucone and 7 Pr_Uwagi.
    ''' </summary>
    Private Sub GridView_Premie_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles GridView_Premie.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then

            Try
                Dim row As GridViewRow = e.Row

                Dim Lab_Imie_Nazwisko As Label = CType(row.Cells(0).FindControl("Label1"), Label)
                Lab_Imie_Nazwisko.Text = row.Cells(1).Text
                Dim TextBox1 As TextBox = CType(row.Cells(0).FindControl("TextBox1"), TextBox)
                TextBox1.Text = row.Cells(2).Text.Replace(",", ".")

                Dim CheckBox2 As CheckBox = CType(row.Cells(0).FindControl("CheckBox2"), CheckBox)
                ' Flags are read by comparing the cell text with "True", so any other text leaves
                ' the box unticked.
                CheckBox2.Checked = IIf(row.Cells(4).Text = "True", True, False)
                Dim CheckBox1 As CheckBox = CType(row.Cells(0).FindControl("CheckBox1"), CheckBox)
                CheckBox1.Checked = IIf(row.Cells(3).Text = "True", True, False)

                Dim TextBox2 As TextBox = CType(row.Cells(0).FindControl("TextBox2"), TextBox)
                TextBox2.Text = row.Cells(5).Text

                Dim CheckBox3 As CheckBox = CType(row.Cells(0).FindControl("CheckBox3"), CheckBox)
                CheckBox3.Checked = IIf(row.Cells(6).Text = "True", True, False)

                Dim TextBox3 As TextBox = CType(row.Cells(0).FindControl("TextBox3"), TextBox)
                TextBox3.Text = row.Cells(7).Text

                ' A row with Pr_Wys set is locked completely, apart from its Pr_Wys box, which
                ' this handler never changes. Otherwise, Kontrolny or KNF users get the Pr_Zatw
                ' and Pr_Odrzucone boxes and the remarks, with amount and description left as the
                ' markup sets them. Other users may edit amount and description only while Pr_Zatw
                ' is off, and never the Pr_Zatw, Pr_Odrzucone or remarks fields.
                If row.Cells(4).Text = "True" Then
                    CheckBox1.Enabled = False
                    CheckBox3.Enabled = False
                    TextBox1.Enabled = False
                    TextBox2.Enabled = False
                    TextBox3.Enabled = False
                Else
                    If Session("Button_Kontrolny") Or Session("Button_KNF") Then
                        CheckBox1.Enabled = True
                        CheckBox3.Enabled = True
                        TextBox3.Enabled = True
                    Else
                        If row.Cells(3).Text = "True" Then
                            TextBox2.Enabled = False
                            TextBox1.Enabled = False
                        Else
                            TextBox2.Enabled = True
                            TextBox1.Enabled = True
                        End If
                        CheckBox1.Enabled = False
                        CheckBox3.Enabled = False
                        TextBox3.Enabled = False
                    End If

                End If
            Catch ex As Exception
                'Nothing
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Stores the large-chart choice, which Page_Load turns into 1000 or 500 pixel chart widths.
    ''' </summary>
    Protected Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.CheckedChanged

        Session("Analizy2_Checked_Duze_Wykresy") = Me.CheckBox3.Checked
        Session("Analizy2_Load") = True
        Response.Redirect("~/Analizy2.aspx")

    End Sub

    ''' <summary>
    ''' Going back to all people (index 0) clears the saved selection. Switching to selected people
    ''' keeps it, so earlier ticks are restored.
    ''' </summary>
    Protected Sub RadioButtonList_Osoby_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioButtonList_Osoby.SelectedIndexChanged

        Session("Analizy2_RadioButtonList_Osoby") = RadioButtonList_Osoby.SelectedIndex
        If Session("Analizy2_RadioButtonList_Osoby") = 0 Then
            Session("Analizy2_CheckBoxList_Wybrane_Osoby") = ""
        End If

        Session("Analizy2_Load") = True
        Response.Redirect("~/Analizy2.aspx")

    End Sub

    Protected Sub CheckBoxList_Wybrane_Osoby_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckBoxList_Wybrane_Osoby.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a '...' literal; for example, a'b becomes
    ''' a''b. Convert.ToString turns Nothing into an empty string, so a missing session value adds
    ''' no text.
    ''' </summary>
    Private Function Sql_Tekst(ByVal wartosc As Object) As String
        Return Convert.ToString(wartosc).Replace("'", "''")
    End Function
End Class
