Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web.UI.WebControls

Imports System.Drawing


''' <summary>
''' Every view setting of this page (year, quarter, region, sort orders, which panels show, the
''' chosen persons) is kept in Session rather than in the controls. Each event handler stores the
''' new choice, sets Przeglad_Load to True and redirects back to Przeglad.aspx. Page_Load then
''' rebuilds all grids from Session on that new request. A postback that does not redirect skips the
''' rebuild, so the failure branches of the amount handlers have to re-show Panel_Zestawienie
''' themselves.
''' </summary>
Public Class Przeglad
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load runs on every request, but the full build runs only while Przeglad_Load is True,
    ''' and the flag is cleared at the end, so one redirect gives one build. The steps run in a
    ''' fixed order: quarter filters, then the role-dependent region and Zbiorcze part, then PPo,
    ''' then PPr, then the grand total. The total has to come last because it reads labels that the
    ''' earlier steps fill.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' Or evaluates both tests. With late binding a missing session value compares equal to 0,
        ' so a user with no Użytkownik_ID is already caught by the first test and sent to
        ' Logowanie.aspx.
        If Session("Użytkownik_ID") = 0 Or IsNothing(Session("Użytkownik_ID")) Then
            Response.Redirect("Logowanie.aspx")
        End If

        ' The master page buttons follow role flags kept in Session. Button_Analizy and
        ' Button_Premie show for any of the three roles KNF, Kontrolny and Kierownik.
        Master.FindControl("Button_KNF").Visible = Session("Button_KNF")

        Master.FindControl("Button_Analizy").Visible = (Session("Button_KNF") Or Session("Button_Kontrolny") Or Session("Button_Kierownik"))
        Master.FindControl("Button_Premie").Visible = (Session("Button_KNF") Or Session("Button_Kontrolny") Or Session("Button_Kierownik"))

        Master.FindControl("Button_Eksport_OPT").Visible = Session("Button_Eksport_OPT")
        Master.FindControl("Button_Profil").Visible = Session("Button_Profil")

        ' Hidden by default on every request. It is shown again only in the role branch below, or
        ' by an amount handler that fails before redirecting.
        Panel_Zestawienie.Visible = False
        ' A missing Przeglad_Load key does not equal True, so a request that no handler prepared
        ' renders only the static controls.
        If Session("Przeglad_Load") = True Then

            ' The defaults are the current year and quarter index 0. They are written back to
            ' Session because the handlers and the Wprowadzanie hand-off read them from there.
            If IsNothing(Session("Przeglad_Rok")) Then Session("Przeglad_Rok") = Now.Year
            TextBox_Rok.Text = Session("Przeglad_Rok")

            If IsNothing(Session("Przeglad_Kwartal")) Then Session("Przeglad_Kwartal") = 0
            DropDownList_Kwartal.SelectedIndex = Session("Przeglad_Kwartal")

            ' The quarter index becomes three month filters because the tables hold the month
            ' differently: JK_Pe rows carry a date in Pe_Data and JK_Zs rows a month number in
            ' Zs_Miesiac. For index 2, SQL_Kwartal is "Month(Pe_Data) in ( 7, 8, 9)" and
            ' SQL_Kwartal_Zasilenia is "Zs_Miesiac in ( 7, 8, 9)". Any index outside 0 to 3 leaves
            ' all three empty.
            Dim SQL_Kwartal As String = ""
            Dim SQL_Kwartal_Zasilenia As String = ""
            Dim SQL_Kwartal_PPr As String = ""

            Select Case Session("Przeglad_Kwartal")
                Case 0
                    SQL_Kwartal = "Month(Pe_Data) in ( 1, 2, 3)"
                    SQL_Kwartal_Zasilenia = "Zs_Miesiac in ( 1, 2, 3)"
                    SQL_Kwartal_PPr = "month(Pe_Data) in ( 1, 2, 3)"
                Case 1
                    SQL_Kwartal = "Month(Pe_Data) in ( 4, 5, 6)"
                    SQL_Kwartal_Zasilenia = "Zs_Miesiac in ( 4, 5, 6)"
                    SQL_Kwartal_PPr = "month(Pe_Data) in ( 4, 5, 6)"
                Case 2
                    SQL_Kwartal = "Month(Pe_Data) in ( 7, 8, 9)"
                    SQL_Kwartal_Zasilenia = "Zs_Miesiac in ( 7, 8, 9)"
                    SQL_Kwartal_PPr = "month(Pe_Data) in ( 7, 8, 9)"
                Case 3
                    SQL_Kwartal = "Month(Pe_Data) in ( 10, 11, 12)"
                    SQL_Kwartal_Zasilenia = "Zs_Miesiac in ( 10, 11, 12)"
                    SQL_Kwartal_PPr = "month(Pe_Data) in ( 10, 11, 12)"
            End Select

            ' These are zeroed before any section runs so that the grand total at the end can
            ' always parse them, even when the panel that fills them stays hidden.
            Label2.Text = 0
            Label6.Text = 0
            Label_Z_Potracenia.Text = 0

            ' Only users with the Kierownik, KNF or Kontrolny flag get the summary, the region
            ' picker and the all-persons check boxes. Other users are limited further down to
            ' their own Pe_Osoba rows.
            If Session("Button_Kierownik") Or Session("Button_KNF") Or Session("Button_Kontrolny") Then
                'Zestawienie
                Panel_Zestawienie.Visible = True

                'Widocznośc filtrów
                CheckBox_Wszystkie_Osoby_PPr.Visible = True
                CheckBox_Wszystkie_Osoby_PPo.Visible = True
                Panel_Region.Visible = True

                ' The regions are the CDN.Centra nodes of level 3, listed by name with
                ' CNT_AdresWezla as the value. That address is used below as a LIKE prefix, so
                ' every salon and employee node under a region matches it.
                DropDownList_Region.DataSource = Tabela_Select("CNT_Nazwa as [Nazwa], CNT_AdresWezla ", "CDN.Centra", "CNT_Poziom = 3", "CNT_Kod", "FIRMA")
                DropDownList_Region.DataTextField = "nazwa"
                DropDownList_Region.DataValueField = "CNT_AdresWezla"
                DropDownList_Region.DataBind()

                ' The first listed region becomes the default only when none is stored, so a
                ' chosen region survives the redirects.
                If IsNothing(Session("Przeglad_Region")) Then Session("Przeglad_Region") = DropDownList_Region.SelectedValue
                DropDownList_Region.SelectedValue = Session("Przeglad_Region")

                ' A user who is Kierownik but neither Kontrolny nor KNF is pinned to the region of
                ' their own employment. The PracEtaty row of Użytkownik_Optima_Operator that has
                ' the PRE_DataDo value in the filter supplies the node address, which is written
                ' to both the picker and Session. The picker is disabled even when no such row is
                ' found.
                If Not Session("Button_Kontrolny") And Not Session("Button_KNF") And Session("Button_Kierownik") Then
                    Dim CDN_PracEtaty As DataTable = Tabela_Select("CNT_AdresWezla", My.Settings._Serwer_BazaFirmowa & ".CDN.PracEtaty INNER JOIN " & _
                                                                   My.Settings._Serwer_BazaFirmowa & ".CDN.Centra ON CDN.PracEtaty.PRE_CntId = CDN.Centra.CNT_CntId", _
                                                                   " (PRE_DataDo = CONVERT(DATETIME, '2999-12-31 00:00:00', 102)) and PRE_PraId = " & Session("Użytkownik_Optima_Operator"), "", "FIRMA")
                    If CDN_PracEtaty.Rows.Count > 0 Then
                        DropDownList_Region.SelectedValue = CDN_PracEtaty.Rows(0).Item("CNT_AdresWezla")
                        Session("Przeglad_Region") = CDN_PracEtaty.Rows(0).Item("CNT_AdresWezla")
                    End If
                    DropDownList_Region.Enabled = False
                End If
                ' The Zbiorcze panel shows the JK_Zs amounts per salon. It is built only while its
                ' check box state in Session is True.
                If Session("Przeglad_CheckBox_Pokaz_Zbiorcze") = True Then
                    CheckBox_Pokaz_Zbiorcze.Checked = True

                    Panel_Zbiorcze.Visible = True

                    Dim CDN_Salony As New DataTable
                    ' This counts the salons as the level 4 nodes whose address starts with the
                    ' region address.
                    CDN_Salony = Tabela_Select("count(CNT_Nazwa) as ile", "CDN.Centra", "CNT_AdresWezla like '" & Session("Przeglad_Region") & "%' and CNT_Poziom = 4", "", "FIRMA")

                    If CDN_Salony.Rows.Count > 0 Then
                        Label1.Text = CDN_Salony.Rows(0).Item("ile")

                        ' All JK_Zs rows of the region and year are fetched only to be counted
                        ' against the expected total.
                        Dim ZS As DataTable = Tabela_Select("Zs_ID", "JK_Zs", "Zs_Salon like '" & Session("Przeglad_Region") & "%' and Zs_Rok = " & TextBox_Rok.Text, "", "WWW")

                        ' Each salon should have one JK_Zs row per month, so the expected count is
                        ' 12 times the salon count; with 5 salons that is 60. When the count
                        ' differs, the loop walks every node above level 3 under the region and
                        ' months 1 to 12, and inserts a row only where that salon, year and month
                        ' has none. Repeated runs therefore add no duplicates.
                        If ZS.Rows.Count <> 12 * CDN_Salony.Rows(0).Item("ile") Then
                            Dim CDN_Centra As DataTable = Tabela_Select("'[' + CNT_Kod + '] ' + CNT_Nazwa AS salon,  CNT_AdresWezla", My.Settings._Serwer_BazaFirmowa & ".CDN.Centra", "CNT_AdresWezla  like '" & Session("Przeglad_Region") & "%' and CNT_Poziom > 3 ", "", "FIRMA")

                            For Each Salon As DataRow In CDN_Centra.Rows
                                For i = 1 To 12
                                    ' There is one lookup per salon and month, with the salon
                                    ' matched by a prefix LIKE on its node address.
                                    Dim Sprawdzenie_Zapis As DataTable = Tabela_Select("Zs_ID", "JK_Zs", "Zs_Salon like '" & Salon.Item("CNT_AdresWezla") & "%'" & _
                                            " and Zs_Rok = " & TextBox_Rok.Text & " and Zs_Miesiac = " & i, "", "WWW")
                                    If Sprawdzenie_Zapis.Rows.Count = 0 Then
                                        ' New rows start with 0 in both amounts, so every month
                                        ' appears in the grid at once and can be edited.
                                        Tabela_WykonajPolecenie("INSERT INTO JK_Zs (Zs_Salon, Zs_Rok, Zs_Miesiac, Zs_Bazowa, Zs_Niestandardowe) VALUES ('" & Salon.Item("CNT_AdresWezla") & "'," & TextBox_Rok.Text & "," & i & ",0,0)", "WWW")
                                    End If
                                Next
                            Next
                        End If
                    Else
                        Label1.Text = 0
                    End If

                    ' The sort text is stored by GridView_Zasilenie_Sorting. Without it the grid
                    ' is ordered by [salon].
                    Dim Sort_Zasilenie As String = ""
                    If Not IsNothing(Session("Przeglad_Zs_SORT")) Then
                        Sort_Zasilenie = Session("Przeglad_Zs_SORT")
                    End If

                    ' Przeglad_Zs_Zbiorczo defaults to True, the grouped view. CheckBox1 mirrors
                    ' it, and its handler switches the view.
                    If IsNothing(Session("Przeglad_Zs_Zbiorczo")) Then Session("Przeglad_Zs_Zbiorczo") = True
                    CheckBox1.Checked = Session("Przeglad_Zs_Zbiorczo")

                    Dim SQL_Salon_Zasilenia As String = ""
                    Dim SQL_Tabela_Zasilenia As String = ""
                    Dim TBL_Zasilenia As DataTable = Nothing
                    ' In grouped mode there is one row per salon for the whole quarter. KNF users
                    ' get Panel_Zbiorcze_Zasilenie_Przyciski1, whose button sets one amount for
                    ' the quarter; other roles get no edit buttons.
                    If Session("Przeglad_Zs_Zbiorczo") Then
                        If Session("Button_KNF") Then
                            Panel_Zbiorcze_Zasilenie_Przyciski.Visible = False
                            Panel_Zbiorcze_Zasilenie_Przyciski1.Visible = True
                        Else
                            Panel_Zbiorcze_Zasilenie_Przyciski.Visible = False
                            Panel_Zbiorcze_Zasilenie_Przyciski1.Visible = False
                        End If

                        ' The grouped select sums both amounts over the quarter's month rows and
                        ' adds the salon's Pe_Typ 2 total for the same year and quarter. It puts
                        ' '-' as Rok and -1 as ID, because a group has no single Zs_ID.
                        SQL_Salon_Zasilenia = "(SELECT     TOP (1) '[' + CNT_Kod + '] ' + CNT_Nazwa AS salon FROM " & My.Settings._Serwer_BazaFirmowa & _
                            ".CDN.Centra WHERE (CNT_AdresWezla = JK_Zs.Zs_Salon)) AS Salon,'-' AS [Rok], SUM(Zs_Bazowa) AS Zs_Bazowa, SUM(Zs_Niestandardowe) AS Zs_Niestandardowe,"
                        SQL_Salon_Zasilenia = SQL_Salon_Zasilenia & "(SELECT   SUM(Pe_Wartosc) AS Pe_Wartosc FROM JK_Pe WHERE (Pe_Typ = 2) AND (Pe_Salon = JK_Zs.Zs_Salon) AND (YEAR(Pe_Data) = " & _
                                               Session("Przeglad_Rok") & ") AND ( " & SQL_Kwartal & ")) AS Pe_Wartosc,  -1 AS [ID]"

                        SQL_Tabela_Zasilenia = "JK_Zs"

                        ' The region test comes after GROUP BY as a HAVING on Zs_Salon, placed at
                        ' the end of the filter text. Rows are first limited by year and quarter,
                        ' grouped per salon, and then only salons under the region are kept.
                        TBL_Zasilenia = Tabela_Select(SQL_Salon_Zasilenia, SQL_Tabela_Zasilenia, "(" & SQL_Kwartal_Zasilenia & ") AND (Zs_Rok = " & _
                                                             Session("Przeglad_Rok") & ") GROUP BY Zs_Salon HAVING      (Zs_Salon LIKE N'" & Session("Przeglad_Region") & "%')", IIf(Sort_Zasilenie <> "", Sort_Zasilenie, "[salon]"), "WWW")

                    Else
                        ' In per-month mode, KNF users get the per-row edit panel
                        ' Panel_Zbiorcze_Zasilenie_Przyciski; other roles get none.
                        If Session("Button_KNF") Then
                            Panel_Zbiorcze_Zasilenie_Przyciski.Visible = True
                            Panel_Zbiorcze_Zasilenie_Przyciski1.Visible = False
                        Else
                            Panel_Zbiorcze_Zasilenie_Przyciski.Visible = False
                            Panel_Zbiorcze_Zasilenie_Przyciski1.Visible = False
                        End If

                        ' The per-month select returns one row per JK_Zs record. Rok is shown as
                        ' Zs_Rok/Zs_Miesiac, next to the salon's Pe_Typ 2 total for that exact
                        ' month. The raw Zs_Bazowa, Zs_Niestandardowe and Zs_ID come last;
                        ' RowDataBound copies the first two into text boxes, and the save buttons
                        ' read the ID from the last cell.
                        SQL_Salon_Zasilenia = "(SELECT top(1) '[' + CNT_Kod +'] ' + CNT_Nazwa as [salon] FROM " & _
                                            My.Settings._Serwer_BazaFirmowa & _
                                            ".CDN.Centra where CNT_AdresWezla = Zs_Salon) as [Salon],  CAST(Zs_Rok AS varchar) + '/' + CAST(Zs_Miesiac AS varchar)" & _
                                            " AS [Rok], Zs_Bazowa as [Zasilenie bazowe], Zs_Niestandardowe as [Zasilenie niestandardowe], " & _
                                                                        "(SELECT     TOP (1) SUM(Pe_Wartosc) AS Pe_Wartosc FROM JK_Pe WHERE     (Pe_Typ = 2) AND " & _
                                            "(Pe_Salon = Zs_Salon) AND (YEAR(Pe_Data) =  Zs_Rok) AND (MONTH(Pe_Data) = Zs_Miesiac)) as Pe_Wartosc, Zs_Bazowa , Zs_Niestandardowe," & _
                                                                          "      Zs_ID AS [ID]"
                        SQL_Tabela_Zasilenia = "JK_Zs"

                        ' Unlike the grouped query, the region test here is a plain WHERE
                        ' condition next to year and quarter.
                        TBL_Zasilenia = Tabela_Select(SQL_Salon_Zasilenia, SQL_Tabela_Zasilenia, "(Zs_Salon like '" & Session("Przeglad_Region") & "%') AND (Zs_rok= " & Session("Przeglad_Rok") & " and " & SQL_Kwartal_Zasilenia & ")", IIf(Sort_Zasilenie <> "", Sort_Zasilenie, "[salon]"), "WWW")
                    End If


                    ' The grid uses only its declared columns, so the extra columns of the select
                    ' do not become new grid columns.
                    GridView_Zasilenie.AutoGenerateColumns = False
                    GridView_Zasilenie.DataSource = TBL_Zasilenia
                    GridView_Zasilenie.DataBind()

                    ' Binding recreates the row check boxes, so the Check_ALL state set in
                    ' GridView_Zasilenie_RowCommand is applied again after each bind. The Else
                    ' branch also turns a missing key into False.
                    If Session("Zasilenie_Check_ALL") Then

                        For Each RowS As GridViewRow In GridView_Zasilenie.Rows

                            Dim CheckBox_Zaznaczenie As CheckBox = TryCast(RowS.FindControl("CheckBox_Zaznaczenie"), CheckBox)
                            CheckBox_Zaznaczenie.Checked = True
                        Next
                    Else
                        Session("Zasilenie_Check_ALL") = False

                        For Each RowS As GridViewRow In GridView_Zasilenie.Rows
                            Dim CheckBox_Zaznaczenie As CheckBox = TryCast(RowS.FindControl("CheckBox_Zaznaczenie"), CheckBox)
                            CheckBox_Zaznaczenie.Checked = False
                        Next
                    End If

                    ' Totals are added only when the grid has produced a footer row.
                    If Not IsNothing(GridView_Zasilenie.FooterRow) Then

                        ' Footer cells 2 to 5 receive the RAZEM label and three totals, so these
                        ' indexes must match the order of the declared columns. The totals are
                        ' queried again from the tables with the same region, year and quarter
                        ' filter rather than summed from the grid rows.
                        Dim Ogólem_Zs_Bazowa As Label = New Label()
                        Ogólem_Zs_Bazowa.Visible = True
                        Ogólem_Zs_Bazowa.Font.Bold = True

                        Ogólem_Zs_Bazowa.Text = "RAZEM:"
                        GridView_Zasilenie.FooterRow.Cells(2).Controls.Add(Ogólem_Zs_Bazowa)

                        Dim Tbl_Ogólem_Zs_Bazowa As DataTable
                        Tbl_Ogólem_Zs_Bazowa = Tabela_Select("sum(Zs_Bazowa) as [Zs_Bazowa]", "JK_Zs",
                                                   "(Zs_Salon like '" & Session("Przeglad_Region") & "%') AND (Zs_rok= " & Session("Przeglad_Rok") & " and " & SQL_Kwartal_Zasilenia & ")",
                                                   "", "WWW")

                        Dim Ogólem_Zs_Bazowa_Kwota As Label = New Label()
                        Ogólem_Zs_Bazowa_Kwota.Visible = True
                        Ogólem_Zs_Bazowa_Kwota.Font.Bold = True

                        If Tbl_Ogólem_Zs_Bazowa.Rows.Count > 0 Then
                            Ogólem_Zs_Bazowa_Kwota.Text = Tbl_Ogólem_Zs_Bazowa.Rows(0).Item("Zs_Bazowa")
                            ' Label2 gets the same value formatted with space separators, for
                            ' example 1234567 becomes "1 234 567". The grand total strips the
                            ' spaces again before CInt.
                            Label2.Text = Format(Tbl_Ogólem_Zs_Bazowa.Rows(0).Item("Zs_Bazowa"), "# ### ##0")
                        Else
                            Ogólem_Zs_Bazowa_Kwota.Text = 0
                            Label2.Text = 0
                        End If
                        GridView_Zasilenie.FooterRow.Cells(3).Controls.Add(Ogólem_Zs_Bazowa_Kwota)

                        Dim Tbl_Ogólem_Zs_Niestandardowe As DataTable
                        Tbl_Ogólem_Zs_Niestandardowe = Tabela_Select("sum(Zs_Niestandardowe) as [Zs_Niestandardowe]", "JK_Zs",
                                                   "(Zs_Salon like '" & Session("Przeglad_Region") & "%') AND (Zs_rok= " & Session("Przeglad_Rok") & " and " & SQL_Kwartal_Zasilenia & ")",
                                                   "", "WWW")

                        Dim Ogólem_Zs_Niestandardowe As Label = New Label()
                        Ogólem_Zs_Niestandardowe.Visible = True
                        Ogólem_Zs_Niestandardowe.Font.Bold = True

                        If Tbl_Ogólem_Zs_Niestandardowe.Rows.Count > 0 Then
                            Ogólem_Zs_Niestandardowe.Text = Tbl_Ogólem_Zs_Niestandardowe.Rows(0).Item("Zs_Niestandardowe")
                            ' Label6 takes the Zs_Niestandardowe total in the same format.
                            Label6.Text = Format(Tbl_Ogólem_Zs_Niestandardowe.Rows(0).Item("Zs_Niestandardowe"), "# ### ##0")
                        Else
                            Ogólem_Zs_Niestandardowe.Text = 0
                            Label6.Text = 0
                        End If
                        GridView_Zasilenie.FooterRow.Cells(4).Controls.Add(Ogólem_Zs_Niestandardowe)

                        Dim Tbl_Ogólem_PPe As DataTable
                        ' isnull makes the sum 0 when no Pe_Typ 2 row matches.
                        Tbl_Ogólem_PPe = Tabela_Select("isnull(sum(Pe_Wartosc),0) as [Pe_Wartosc]", "JK_Pe",
                                                   "(Pe_Salon like '" & Session("Przeglad_Region") & "%') AND (year(Pe_Data)= " & Session("Przeglad_Rok") & " and " &
                                                   SQL_Kwartal_PPr & ") and  (Pe_Typ = 2)", "", "WWW")

                        Dim Ogólem_PPe As Label = New Label()
                        Ogólem_PPe.Visible = True
                        Ogólem_PPe.Font.Bold = True
                        If Tbl_Ogólem_PPe.Rows.Count > 0 Then
                            Ogólem_PPe.Text = Tbl_Ogólem_PPe.Rows(0).Item("Pe_Wartosc")
                        Else
                            Ogólem_PPe.Text = 0
                        End If

                        GridView_Zasilenie.FooterRow.Cells(5).Controls.Add(Ogólem_PPe)

                    End If
                    ' The last three declared columns hold the raw amounts and the ID. They are
                    ' hidden only after DataBind, so RowDataBound has already copied their values
                    ' into the text boxes.
                    GridView_Zasilenie.Columns(GridView_Zasilenie.Columns.Count - 1).Visible = False
                    GridView_Zasilenie.Columns(GridView_Zasilenie.Columns.Count - 2).Visible = False
                    GridView_Zasilenie.Columns(GridView_Zasilenie.Columns.Count - 3).Visible = False

                    Dim PPe As DataTable
                    ' The filter adds the region for the three roles, then the year, the quarter
                    ' and Pe_Typ 2. The own-operator test is added only when the user is neither
                    ' Kierownik nor KNF. A KNF user therefore gets the region total, while a user
                    ' who is only Kontrolny gets their own rows within the region.
                    PPe = Tabela_Select("isnull(sum(Pe_Wartosc),0) as [Pe_Wartosc]", "JK_Pe", _
                                        IIf(Session("Button_Kierownik") Or Session("Button_KNF") Or Session("Button_Kontrolny"), " (Pe_Region = '" & DropDownList_Region.SelectedValue.Trim & "') and ", "") &
                                        " (Pe_Typ =2) and (Year(Pe_Data)= " & Session("Przeglad_Rok") & " and " & SQL_Kwartal & ") " & _
                                        IIf(Session("Button_Kierownik") = False And Session("Button_KNF") = False, " and Pe_Osoba = " & Session("Użytkownik_Optima_Operator"), ""), "", "WWW")
                    If PPe.Rows.Count > 0 Then
                        Label_Z_Potracenia.Text = Format(PPe.Rows(0).Item("Pe_Wartosc"), "# ### ##0")
                    Else
                        Label_Z_Potracenia.Text = 0
                    End If
                Else
                    ' Hiding the panel also turns a missing key into False.
                    Session("Przeglad_CheckBox_Pokaz_Zbiorcze") = False
                    Panel_Zbiorcze.Visible = False
                End If
            Else
                ' Users without one of the three roles get no summary, no region picker and no
                ' all-persons switches. Their person lists below are therefore always hidden.
                Panel_Zestawienie.Visible = False
                Panel_Region.Visible = False

                CheckBox_Wszystkie_Osoby_PPr.Visible = False
                CheckBox_Wszystkie_Osoby_PPo.Visible = False

            End If

            ' The PPo section lists the Pe_Typ 2 entries of the chosen period. Its total also
            ' feeds Label_Z_Potracenia.
            If Session("Przeglad_CheckBox_Pokaz_PPo") = True Then

                CheckBox_Pokaz_PPo.Checked = True
                Panel_PPo.Visible = True
                ' Przeglad_DropDownList_Osoba_PPo holds the all-persons check box state and
                ' defaults to True. The person list is shown only when it is False.
                If IsNothing(Session("Przeglad_DropDownList_Osoba_PPo")) Then Session("Przeglad_DropDownList_Osoba_PPo") = True
                CheckBox_Wszystkie_Osoby_PPo.Checked = Session("Przeglad_DropDownList_Osoba_PPo")
                DropDownList_Osoba_PPo.Visible = Not Session("Przeglad_DropDownList_Osoba_PPo")
                If DropDownList_Osoba_PPo.Visible Then
                    ' The employees listed are those whose PracEtaty row belongs to a node under
                    ' the region prefix. Each is shown as surname, first name and code, with
                    ' PRe_PraId as the value, which is compared with Pe_Osoba.
                    DropDownList_Osoba_PPo.DataSource = Tabela_Select("RTRIM(PRe_Nazwisko) + ' ' + RTRIM(PRe_Imie1) + ' [' + PRE_Kod + ']' AS nazwisko,PRe_PraId ", _
                                            My.Settings._Serwer_BazaFirmowa & ".CDN.PracEtaty INNER JOIN " & My.Settings._Serwer_BazaFirmowa & _
                            ".CDN.Centra ON CDN.PracEtaty.PRE_CntId = CDN.Centra.CNT_CntId", "CNT_AdresWezla like '" & Session("Przeglad_Region") & "%'",
                            "RTRIM(PRe_Nazwisko) + ' ' + RTRIM(PRe_Imie1)", "FIRMA")
                    DropDownList_Osoba_PPo.DataTextField = "nazwisko"
                    DropDownList_Osoba_PPo.DataValueField = "PRe_PraId"
                    DropDownList_Osoba_PPo.DataBind()

                    ' This restores the person chosen before the last redirect.
                    If Not IsNothing(Session("DropDownList_Osoba_PPo_SelectedValue")) Then DropDownList_Osoba_PPo.SelectedValue = Session("DropDownList_Osoba_PPo_SelectedValue")

                End If

                Dim Sort_PPo As String = ""
                If Not IsNothing(Session("Przeglad_PPo_SORT")) Then
                    Sort_PPo = Session("Przeglad_PPo_SORT")
                End If

                If IsNothing(Session("Przeglad_PokazOpis_PPo")) Then
                    Session("Przeglad_PokazOpis_PPo") = False
                End If
                CheckBox_Pokaz_Opis_PPo.Checked = Session("Przeglad_PokazOpis_PPo")

                Dim SQL_Salon_PPr As String
                ' The column order is fixed: reason, optional reason description, date as
                ' yyyy-MM-dd, PLN, rated person, remarks, rating operator, period, and ID last.
                ' The footer cell indexes and the hiding of the last column depend on this order.
                SQL_Salon_PPr = "JK_PPo.PPo_Powod AS [powód premiowy]" & _
                                 IIf(Session("Przeglad_PokazOpis_PPo"), ", PPo_Opis as [opis powodu] ", "") & ", format(JK_Pe.Pe_Data, 'yyyy-MM-dd') AS [data zdarzenia / ewidencji], JK_Pe.Pe_Wartosc AS PLN, " & _
                                "(SELECT     TOP (1) RTRIM(PRI_Nazwisko) + ' ' + RTRIM(PRI_Imie1) AS nazwisko " & _
                                "FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx WHERE      (PRI_PraId = JK_Pe.Pe_Osoba)) AS oceniany, " & _
                                "JK_Pe.Pe_Opis AS [opis / uwagi], JK_Operatorzy.Operator AS oceniający,  JK_Pe.Pe_ZaOkres AS [uwzględnij w], JK_Pe.Pe_ID AS ID"

                ' Left joins keep JK_Pe rows that have no matching operator or reason, with those
                ' columns empty.
                Dim SQL_Tabela_PPo As String = "JK_Pe LEFT OUTER JOIN JK_Operatorzy ON JK_Pe.Pe_Operator = JK_Operatorzy.ID LEFT OUTER JOIN JK_PPo ON JK_Pe.Pe_Powod = JK_PPo.PPo_ID"
                ' The filter is built step by step. After the period test it is never empty, so
                ' every later condition is joined with " and ".
                Dim SQL_Where_PPo As String = IIf(Session("Button_Kierownik") Or Session("Button_KNF") Or Session("Button_Kontrolny"), " (Pe_Region = '" & DropDownList_Region.SelectedValue.Trim & "') ", "")
                SQL_Where_PPo = SQL_Where_PPo & IIf(SQL_Where_PPo.Trim <> "", " and ", "") & " (Year(Pe_Data)= " & Session("Przeglad_Rok") & " and " & SQL_Kwartal & ") "

                ' A shown person list filters by the chosen person. Otherwise any user who is not
                ' Kierownik is limited to their own operator rows, and a Kierownik with all
                ' persons selected sees the whole region.
                If DropDownList_Osoba_PPo.Visible Then
                    SQL_Where_PPo = SQL_Where_PPo & IIf(SQL_Where_PPo.Trim <> "", " and ", "") & " (JK_Pe.Pe_Osoba = " & DropDownList_Osoba_PPo.SelectedValue & ") "
                Else
                    If Not Session("Button_Kierownik") Then
                        SQL_Where_PPo = SQL_Where_PPo & IIf(SQL_Where_PPo.Trim <> "", " and ", "") & " (JK_Pe.Pe_Osoba = " & Session("Użytkownik_Optima_Operator") & ") "
                    End If
                End If

                ' A null Pe_Archiwalny counts as not archived. Pe_Typ 2 separates these rows from
                ' the PPr entries of type 1.
                SQL_Where_PPo = SQL_Where_PPo & " and (Pe_Archiwalny = 0 or Pe_Archiwalny is null) and (Pe_Typ = 2) "

                Dim TBL_PPo As DataTable = Tabela_Select(SQL_Salon_PPr, SQL_Tabela_PPo, SQL_Where_PPo, Sort_PPo, "WWW")

                Dim Data_Kolumn As DataColumn
                ' The columns are rebuilt from the result table on every build. They are cleared
                ' first so that a rebuild does not add a second set.
                GridView_PPo.Columns.Clear()

                ' KNF users get an "E" button column first. Its clicks reach
                ' GridView_PPo_RowCommand with CommandName "E", and it shifts every data column
                ' one cell to the right.
                If Session("Button_KNF") = True Then
                    Dim ButtonField As New ButtonField

                    ButtonField.ButtonType = ButtonType.Button
                    ButtonField.ItemStyle.Width = 20
                    ButtonField.Text = "E"
                    ButtonField.CommandName = "E"
                    GridView_PPo.Columns.Add(ButtonField)
                    GridView_PPo.Columns(GridView_PPo.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
                    GridView_PPo.Columns(GridView_PPo.Columns.Count - 1).ItemStyle.Width = 20
                End If
                ' There is one column per result column, and Boolean columns become check box
                ' fields. Each column sorts by its result column name, which the Sorting handler
                ' wraps in brackets.
                For Each Data_Kolumn In TBL_PPo.Columns
                    If Data_Kolumn.DataType.Name = "Boolean" Then
                        Dim Pole_CheckBox As CheckBoxField = New CheckBoxField()
                        Pole_CheckBox.HeaderText = Data_Kolumn.ColumnName
                        Pole_CheckBox.DataField = Data_Kolumn.ColumnName
                        Pole_CheckBox.SortExpression = Data_Kolumn.ColumnName
                        GridView_PPo.Columns.Add(Pole_CheckBox)
                    Else
                        Dim BoundField As BoundField = New BoundField()
                        BoundField.HeaderText = Data_Kolumn.ColumnName
                        BoundField.DataField = Data_Kolumn.ColumnName
                        BoundField.SortExpression = Data_Kolumn.ColumnName

                        GridView_PPo.Columns.Add(BoundField)
                    End If
                Next

                GridView_PPo.AutoGenerateColumns = False
                GridView_PPo.DataSource = TBL_PPo
                GridView_PPo.DataBind()

                ' The RAZEM label goes into the cell before PLN and the sum into the PLN cell.
                ' Without the description or the KNF column, reason is 0, date 1 and PLN 2, so the
                ' label goes in cell 1 and the sum in cell 2. With both, the label goes in cell 3
                ' and the sum in cell 4.
                If Not IsNothing(GridView_PPo.FooterRow) Then

                    Dim Ile_Powodow As Label = New Label()
                    Ile_Powodow.Visible = True
                    Ile_Powodow.Font.Bold = True

                    Ile_Powodow.Text = "RAZEM:"
                    GridView_PPo.FooterRow.Cells(IIf(Session("Przeglad_PokazOpis_PPo"), 2, 1) + IIf(Session("Button_KNF") = True, 1, 0)).Controls.Add(Ile_Powodow)

                    Dim TBL_SUM_PPe As DataTable
                    ' The sum reuses SQL_Where_PPo on JK_Pe alone. This works because every
                    ' condition names only Pe_ columns, so the joins are not needed.
                    TBL_SUM_PPe = Tabela_Select("isnull(sum(Pe_Wartosc),0) as [Pe_Wartosc]", "JK_Pe", SQL_Where_PPo,
                                                   "", "WWW")

                    Dim PPe_SUM As Label = New Label()
                    PPe_SUM.Visible = True
                    PPe_SUM.Font.Bold = True
                    If TBL_SUM_PPe.Rows.Count > 0 Then
                        PPe_SUM.Text = TBL_SUM_PPe.Rows(0).Item("Pe_Wartosc")
                        ' This replaces the earlier Label_Z_Potracenia value with the total of
                        ' what this panel shows, including the person filter.
                        Label_Z_Potracenia.Text = Format(TBL_SUM_PPe.Rows(0).Item("Pe_Wartosc"), "# ### ##0")
                    Else
                        PPe_SUM.Text = 0
                        Label_Z_Potracenia.Text = 0
                    End If

                    GridView_PPo.FooterRow.Cells(IIf(Session("Przeglad_PokazOpis_PPo"), 3, 2) + IIf(Session("Button_KNF") = True, 1, 0)).Controls.Add(PPe_SUM)
                End If

                ' The ID column is hidden after binding. The row cells still hold it, and
                ' RowCommand finds it by its header "ID".
                GridView_PPo.Columns(GridView_PPo.Columns.Count - 1).Visible = False

            Else
                Session("Przeglad_CheckBox_Pokaz_PPo") = False
                Panel_PPo.Visible = False
            End If

            ' The PPr section mirrors PPo but lists Pe_Typ 1 entries with the value shown as PKT.
            ' Its total appears only in the grid footer and does not change Label_Z_Potracenia.
            If Session("Przeglad_CheckBox_Pokaz_PPr") = True Then

                CheckBox_Pokaz_PPr.Checked = True
                Panel_PPr.Visible = True
                ' Przeglad_DropDownList_Osoba_PPr plays the same all-persons role for this
                ' section, also defaulting to True.
                If IsNothing(Session("Przeglad_DropDownList_Osoba_PPr")) Then Session("Przeglad_DropDownList_Osoba_PPr") = True
                CheckBox_Wszystkie_Osoby_PPr.Checked = Session("Przeglad_DropDownList_Osoba_PPr")
                DropDownList_Osoba_PPr.Visible = Not Session("Przeglad_DropDownList_Osoba_PPr")
                If DropDownList_Osoba_PPr.Visible Then
                    DropDownList_Osoba_PPr.DataSource = Tabela_Select("RTRIM(PRe_Nazwisko) + ' ' + RTRIM(PRe_Imie1) + ' [' + PRE_Kod + ']' AS nazwisko,PRe_PraId ",
                                            My.Settings._Serwer_BazaFirmowa & ".CDN.PracEtaty INNER JOIN " & My.Settings._Serwer_BazaFirmowa & _
                            ".CDN.Centra ON CDN.PracEtaty.PRE_CntId = CDN.Centra.CNT_CntId", "CNT_AdresWezla like '" & Session("Przeglad_Region") & "%'",
                            "RTRIM(PRe_Nazwisko) + ' ' + RTRIM(PRe_Imie1)", "FIRMA")
                    DropDownList_Osoba_PPr.DataTextField = "nazwisko"
                    DropDownList_Osoba_PPr.DataValueField = "PRe_PraId"
                    DropDownList_Osoba_PPr.DataBind()

                    If Not IsNothing(Session("DropDownList_Osoba_PPr_SelectedValue")) Then DropDownList_Osoba_PPr.SelectedValue = Session("DropDownList_Osoba_PPr_SelectedValue")

                End If

                Dim Sort_PPr As String = ""
                If Not IsNothing(Session("Przeglad_PPr_SORT")) Then
                    Sort_PPr = Session("Przeglad_PPr_SORT")
                End If

                If IsNothing(Session("Przeglad_PokazOpis_PPr")) Then
                    Session("Przeglad_PokazOpis_PPr") = False
                End If
                CheckBox_Pokaz_Opis_PPr.Checked = Session("Przeglad_PokazOpis_PPr")

                Dim SQL_Salon_PPr As String
                SQL_Salon_PPr = "JK_PPr.PPr_Powod AS [powód premiowy]" & _
                                 IIf(Session("Przeglad_PokazOpis_PPr"), ", PPr_Opis as [opis powodu] ", "") & ", format(JK_Pe.Pe_Data, 'yyyy-MM-dd') AS [data zdarzenia / ewidencji], JK_Pe.Pe_Wartosc AS PKT, " & _
                                "(SELECT     TOP (1) RTRIM(PRI_Nazwisko) + ' ' + RTRIM(PRI_Imie1) AS nazwisko " & _
                                "FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx WHERE      (PRI_PraId = JK_Pe.Pe_Osoba)) AS oceniany, " & _
                                "JK_Pe.Pe_Opis AS [opis / uwagi], JK_Operatorzy.Operator AS oceniający,  JK_Pe.Pe_ZaOkres AS [uwzględnij w], JK_Pe.Pe_ID AS ID"

                Dim SQL_Tabela_PPr As String = "JK_Pe LEFT OUTER JOIN JK_Operatorzy ON JK_Pe.Pe_Operator = JK_Operatorzy.ID LEFT OUTER JOIN JK_PPr ON JK_Pe.Pe_Powod = JK_PPr.PPr_ID"
                Dim SQL_Where_PPr As String = IIf(Session("Button_Kierownik") Or Session("Button_KNF") Or Session("Button_Kontrolny"), " (Pe_Region = '" & DropDownList_Region.SelectedValue.Trim & "') ", "")
                ' The period test makes the filter non-empty, exactly as in the PPo section.
                SQL_Where_PPr = SQL_Where_PPr & IIf(SQL_Where_PPr.Trim <> "", " and ", "") & " (Year(Pe_Data)= " & Session("Przeglad_Rok") & " and " & SQL_Kwartal & ") "

                If DropDownList_Osoba_PPr.Visible Then
                    SQL_Where_PPr = SQL_Where_PPr & IIf(SQL_Where_PPr.Trim <> "", " and ", "") & " (JK_Pe.Pe_Osoba = " & DropDownList_Osoba_PPr.SelectedValue & ") "
                Else
                    If Not Session("Button_Kierownik") Then
                        SQL_Where_PPr = SQL_Where_PPr & IIf(SQL_Where_PPr.Trim <> "", " and ", "") & " (JK_Pe.Pe_Osoba = " & Session("Użytkownik_Optima_Operator") & ") "
                    End If
                End If

                ' This section keeps type 1 rows that are not archived.
                SQL_Where_PPr = SQL_Where_PPr & " and (Pe_Archiwalny = 0 or Pe_Archiwalny is null) and (Pe_Typ = 1) "

                Dim TBL_PPr As DataTable = Tabela_Select(SQL_Salon_PPr, SQL_Tabela_PPr, SQL_Where_PPr, Sort_PPr, "WWW")

                Dim Data_Kolumn As DataColumn
                GridView_PPr.Columns.Clear()

                If Session("Button_KNF") = True Then
                    Dim ButtonField As New ButtonField

                    ButtonField.ButtonType = ButtonType.Button
                    ButtonField.ItemStyle.Width = 20
                    ButtonField.Text = "E"
                    ButtonField.CommandName = "E"
                    GridView_PPr.Columns.Add(ButtonField)
                    GridView_PPr.Columns(GridView_PPr.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
                    GridView_PPr.Columns(GridView_PPr.Columns.Count - 1).ItemStyle.Width = 20
                End If
                For Each Data_Kolumn In TBL_PPr.Columns
                    If Data_Kolumn.DataType.Name = "Boolean" Then
                        Dim Pole_CheckBox As CheckBoxField = New CheckBoxField()
                        Pole_CheckBox.HeaderText = Data_Kolumn.ColumnName
                        Pole_CheckBox.DataField = Data_Kolumn.ColumnName
                        Pole_CheckBox.SortExpression = Data_Kolumn.ColumnName
                        GridView_PPr.Columns.Add(Pole_CheckBox)
                    Else
                        Dim BoundField As BoundField = New BoundField()
                        BoundField.HeaderText = Data_Kolumn.ColumnName
                        BoundField.DataField = Data_Kolumn.ColumnName
                        BoundField.SortExpression = Data_Kolumn.ColumnName

                        GridView_PPr.Columns.Add(BoundField)
                    End If
                Next

                GridView_PPr.AutoGenerateColumns = False
                GridView_PPr.DataSource = TBL_PPr
                GridView_PPr.DataBind()

                If Not IsNothing(GridView_PPr.FooterRow) Then

                    Dim Ile_Powodow As Label = New Label()
                    Ile_Powodow.Visible = True
                    Ile_Powodow.Font.Bold = True

                    Ile_Powodow.Text = "RAZEM:"
                    ' The footer cells use the same arithmetic as PPo, with PKT in the place of
                    ' PLN.
                    GridView_PPr.FooterRow.Cells(IIf(Session("Przeglad_PokazOpis_PPr"), 2, 1) + IIf(Session("Button_KNF") = True, 1, 0)).Controls.Add(Ile_Powodow)

                    Dim TBL_SUM_PPe As DataTable
                    TBL_SUM_PPe = Tabela_Select("isnull(sum(Pe_Wartosc),0) as [Pe_Wartosc]", "JK_Pe", SQL_Where_PPr,
                                                   "", "WWW")

                    Dim PPe_SUM As Label = New Label()
                    PPe_SUM.Visible = True
                    PPe_SUM.Font.Bold = True
                    If TBL_SUM_PPe.Rows.Count > 0 Then
                        PPe_SUM.Text = TBL_SUM_PPe.Rows(0).Item("Pe_Wartosc")
                    Else
                        PPe_SUM.Text = 0
                    End If

                    GridView_PPr.FooterRow.Cells(IIf(Session("Przeglad_PokazOpis_PPr"), 3, 2) + IIf(Session("Button_KNF") = True, 1, 0)).Controls.Add(PPe_SUM)
                End If

                ' The hidden last column is the ID that GridView_PPr_RowCommand reads.
                GridView_PPr.Columns(GridView_PPr.Columns.Count - 1).Visible = False

                ' The add buttons are shown for the three roles. Their visibility is set only
                ' while the PPr panel is built.
                Button_Dodaj_PPr.Visible = (Session("Button_Kierownik") Or Session("Button_KNF") Or Session("Button_Kontrolny"))
                Button_Dodaj_PPo.Visible = (Session("Button_Kierownik") Or Session("Button_KNF") Or Session("Button_Kontrolny"))
            Else
                Session("Przeglad_CheckBox_Pokaz_PPr") = False
                Panel_PPr.Visible = False
            End If

            ' The grand total adds Label2, Label6, Label_Z_Potracenia and Label4, which is always
            ' 0 here. For example "1 200", "300", "45" and "0" give 1545, shown as "1 545".
            If Session("Button_Kierownik") Or Session("Button_KNF") Or Session("Button_Kontrolny") Then
                Label4.Text = 0
                Label5.Text = Format(CInt(Label2.Text.Replace(" ", "")) + CInt(Label6.Text.Replace(" ", "")) + CInt(Label_Z_Potracenia.Text.Replace(" ", "")) + CInt(Label4.Text.Replace(" ", "")), "# ### ##0")

            End If

            ' The flag is cleared so that a later postback without a redirect does not rebuild the
            ' page or rerun the inserts.
            Session("Przeglad_Load") = False
        End If
        ' The focus is set on every request, including postbacks that skip the build.
        DropDownList_Region.Focus()
    End Sub

    ''' <summary>
    ''' For a ButtonField the CommandArgument is the row index. The row's cells are searched for the
    ''' one whose header is "ID", and ID stays -1 when there is none. Any conversion error ends the
    ''' handler without action. The ThreadAbortException raised by Response.Redirect is caught here
    ''' too, but the runtime raises it again after the Catch, so the redirect still completes.
    ''' </summary>
    Private Sub GridView_PPr_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles GridView_PPr.RowCommand

        Dim ID As Integer = -1
        Try
            Dim index As Integer = Convert.ToInt32(e.CommandArgument)
            For Each KOMORKA As DataControlFieldCell In GridView_PPr.Rows(index).Cells
                If KOMORKA.ContainingField.HeaderText = "ID" Then
                    ID = KOMORKA.Text
                    Exit For
                End If
            Next
            Select Case e.CommandName

                ' The "E" command hands the entry to Wprowadzanie.aspx in edit mode: the kind PPr,
                ' the current year and quarter, the entry ID, and a cleared reason.
                Case "E"
                    Session("Wprowadzanie_Load") = True
                    Session("Wprowadzanie_Dodaj_CO") = "PPr"
                    Session("Wprowadzanie_Dodaj_Rok") = Session("Przeglad_Rok")
                    Session("Wprowadzanie_Dodaj_Kwartal") = Session("Przeglad_Kwartal")
                    Session("Wprowadzanie_Dodaj_Edycja_ID") = ID
                    Session("Wprowadzanie_Powod") = Nothing
                    Session("Wprowadzanie_Dodaj_Typ_Powodu") = 0
                    Session("Wprowadzanie_Edycja") = True

                    Response.Redirect("~/Wprowadzanie.aspx")

                Case "T"

                Case "U"

            End Select
        Catch ex As Exception
            Return
        End Try
    End Sub

    ''' <summary>
    ''' This works the same as GridView_PPr_RowCommand but opens the entry as kind PPo.
    ''' </summary>
    Private Sub GridView_PPo_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles GridView_PPo.RowCommand

        Dim ID As Integer = -1
        Try
            Dim index As Integer = Convert.ToInt32(e.CommandArgument)
            For Each KOMORKA As DataControlFieldCell In GridView_PPo.Rows(index).Cells
                If KOMORKA.ContainingField.HeaderText = "ID" Then
                    ID = KOMORKA.Text
                    Exit For
                End If
            Next
            Select Case e.CommandName

                Case "E"
                    Session("Wprowadzanie_Load") = True
                    Session("Wprowadzanie_Dodaj_CO") = "PPo"
                    Session("Wprowadzanie_Dodaj_Rok") = Session("Przeglad_Rok")
                    Session("Wprowadzanie_Dodaj_Kwartal") = Session("Przeglad_Kwartal")
                    Session("Wprowadzanie_Dodaj_Edycja_ID") = ID
                    Session("Wprowadzanie_Powod") = Nothing
                    Session("Wprowadzanie_Dodaj_Typ_Powodu") = 0
                    Session("Wprowadzanie_Edycja") = True

                    Response.Redirect("~/Wprowadzanie.aspx")

                Case "T"

                Case "U"

            End Select
        Catch ex As Exception
            Return
        End Try
    End Sub


    ''' <summary>
    ''' One Session key holds the direction for all columns and flips on every click. The first
    ''' click gives DESC, so clicking PLN twice yields "[PLN] DESC" and then "[PLN] ASC". The text
    ''' becomes the sort argument of the next build.
    ''' </summary>
    Protected Sub GridView_PPr_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles GridView_PPr.Sorting
        If Session("Przeglad_PPr_SORT_Kierunek") = "DESC" Then
            Session("Przeglad_PPr_SORT_Kierunek") = "ASC"
        Else
            Session("Przeglad_PPr_SORT_Kierunek") = "DESC"
        End If
        Session("Przeglad_PPr_SORT") = "[" & e.SortExpression & "] " & Session("Przeglad_PPr_SORT_Kierunek")
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub
    ''' <summary>
    ''' This is the same toggle for the PPo grid, with its own Session keys.
    ''' </summary>
    Protected Sub GridView_PPo_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles GridView_PPo.Sorting
        If Session("Przeglad_PPo_SORT_Kierunek") = "DESC" Then
            Session("Przeglad_PPo_SORT_Kierunek") = "ASC"
        Else
            Session("Przeglad_PPo_SORT_Kierunek") = "DESC"
        End If
        Session("Przeglad_PPo_SORT") = "[" & e.SortExpression & "] " & Session("Przeglad_PPo_SORT_Kierunek")
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    ''' <summary>
    ''' This collects a pair of amount and ID for each GridView_PPr row whose TextBox_Zamawiam holds
    ''' a positive number, and passes the list to Zamowienia_Szczegoly.aspx as the new order "NOWE".
    ''' </summary>
    Protected Sub Button_DodajNowe_Click(sender As Object, e As System.EventArgs)

        Dim Kolumna_Zamawiane As Integer = -1

        ' This finds the index of the column whose header is "ID", or -1 if there is none.
        For Each KolumnaGrid As DataControlField In GridView_PPr.Columns
            If KolumnaGrid.HeaderText = "ID" Then
                Kolumna_Zamawiane = GridView_PPr.Columns.IndexOf(KolumnaGrid)
                Exit For
            End If
        Next

        Dim ListaZaznaczen As New ArrayList

        For Each WierszGrid As GridViewRow In GridView_PPr.Rows
            Dim TextBox_Zamawiam As TextBox
            Dim Ile As Double
            ' Each row is handled inside Try. A row without the text box, with a non-numeric
            ' amount or without a readable ID is skipped. With no ID column, Cells(-1) throws, so
            ' every row is skipped and the list stays empty.
            Try
                TextBox_Zamawiam = DirectCast(WierszGrid.FindControl("TextBox_Zamawiam"), TextBox)
                Ile = TextBox_Zamawiam.Text
                If Ile > 0 Then
                    ListaZaznaczen.Add(New Double() {Ile, CInt(WierszGrid.Cells(Kolumna_Zamawiane).Text)})
                End If
            Catch ex As Exception
            End Try


        Next
        ' Session carries the list and the start state to Zamowienia_Szczegoly.aspx.
        Session("Zamowienia_Szczegoly_TBL_Zaznaczen") = ListaZaznaczen
        Session("Zamowienia_Szczegoly_Powrot") = False
        Session("Zamowienia_Szczegoly_Edycja") = False
        Session("Zamowienia_Szczegoly_Numer_Zamowienia") = "NOWE"
        Session("Zamowienia_Szczegoly_Load") = True
        Session("Zamowienia_Szczegoly_Uzytkownik_ID") = Session("Użytkownik_ID")
        Response.Redirect("~/Zamowienia_Szczegoly.aspx")

    End Sub

    Private Sub GridView_PPr_RowCreated(sender As Object, e As GridViewRowEventArgs) Handles GridView_PPr.RowCreated

    End Sub

    Private Sub Cennik_Odswiez_Click()

    End Sub


    ''' <summary>
    ''' Only a whole number replaces the stored year. After the redirect, Page_Load writes the
    ''' stored year back into TextBox_Rok, so invalid text is discarded.
    ''' </summary>
    Protected Sub TextBox_Rok_TextChanged(sender As Object, e As System.EventArgs) Handles TextBox_Rok.TextChanged
        Dim Rok As Integer
        If Integer.TryParse(TextBox_Rok.Text.Trim, Rok) Then
            Session("Przeglad_Rok") = Rok.ToString
        End If
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")

    End Sub

    ''' <summary>
    ''' The stored SelectedIndex feeds the Select Case in Page_Load, so the list items must be in
    ''' quarter order with the first quarter at index 0.
    ''' </summary>
    Protected Sub DropDownList_Kwartal_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles DropDownList_Kwartal.SelectedIndexChanged
        Session("Przeglad_Kwartal") = DropDownList_Kwartal.SelectedIndex
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub
    ''' <summary>
    ''' The new entry is set up like the edit hand-off, but no edit ID and no edit flag are set.
    ''' </summary>
    Protected Sub Button_Dodaj_PPr_Click(sender As Object, e As System.EventArgs) Handles Button_Dodaj_PPr.Click

        Session("Wprowadzanie_Load") = True
        Session("Wprowadzanie_Dodaj_CO") = "PPr"
        Session("Wprowadzanie_Dodaj_Rok") = Session("Przeglad_Rok")
        Session("Wprowadzanie_Dodaj_Kwartal") = Session("Przeglad_Kwartal")
        Session("Wprowadzanie_Dodaj_Typ_Powodu") = 0
        Response.Redirect("~/Wprowadzanie.aspx")

    End Sub

    Protected Sub Button_Dodaj_PPo_Click(sender As Object, e As System.EventArgs) Handles Button_Dodaj_PPo.Click

        Session("Wprowadzanie_Load") = True
        Session("Wprowadzanie_Dodaj_CO") = "PPo"
        Session("Wprowadzanie_Dodaj_Rok") = Session("Przeglad_Rok")
        Session("Wprowadzanie_Dodaj_Kwartal") = Session("Przeglad_Kwartal")
        Session("Wprowadzanie_Dodaj_Typ_Powodu") = 0
        Response.Redirect("~/Wprowadzanie.aspx")

    End Sub

    ''' <summary>
    ''' The description column is added to or dropped from the PPr select on the next build.
    ''' </summary>
    Protected Sub CheckBox_Pokaz_Opis_PPr_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Opis_PPr.CheckedChanged
        Session("Przeglad_PokazOpis_PPr") = CheckBox_Pokaz_Opis_PPr.Checked
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_Opis_PPo_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Opis_PPo.CheckedChanged
        Session("Przeglad_PokazOpis_PPo") = CheckBox_Pokaz_Opis_PPo.Checked
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    ''' <summary>
    ''' A new region also clears Wprowadzanie_Salon.
    ''' </summary>
    Protected Sub DropDownList_Region_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles DropDownList_Region.SelectedIndexChanged
        Session("Przeglad_Region") = DropDownList_Region.SelectedValue
        Session("Wprowadzanie_Salon") = Nothing
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    ''' <summary>
    ''' The Check_ALL command flips the flag, and a missing key becomes True on the first click. The
    ''' boxes set here are set again by Page_Load after the redirect.
    ''' </summary>
    Private Sub GridView_Zasilenie_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles GridView_Zasilenie.RowCommand

        Select Case e.CommandName

            Case "Check_ALL"
                If IsNothing(Session("Zasilenie_Check_ALL")) Then Session("Zasilenie_Check_ALL") = False
                If Session("Zasilenie_Check_ALL") = False Then
                    Session("Zasilenie_Check_ALL") = True
                Else
                    Session("Zasilenie_Check_ALL") = False
                End If

                For Each RowS In GridView_Zasilenie.Rows

                    Dim CheckBox_Zaznaczenie As CheckBox = TryCast(RowS.FindControl("CheckBox_Zaznaczenie"), CheckBox)
                    CheckBox_Zaznaczenie.Checked = Session("Zasilenie_Check_ALL")
                Next

                Session("Przeglad_Load") = True
                Response.Redirect("~/Przeglad.aspx")

        End Select
    End Sub

    ''' <summary>
    ''' For data rows, this copies the hidden raw amounts into the editable text boxes. The text
    ''' boxes are enabled only for KNF users in per-month mode; in grouped mode they hold the
    ''' quarter sums.
    ''' </summary>
    Private Sub GridView_Zasilenie_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView_Zasilenie.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then

            If e.Row.RowIndex >= 0 Then

                Dim TextBox_Zasilenie_Bazowe As TextBox = TryCast(e.Row.FindControl("TextBox_Zasilenie_Bazowe"), TextBox)
                ' Cells Count-3 and Count-2 are the raw Zs_Bazowa and Zs_Niestandardowe, which
                ' hold values at this point because the columns are hidden only after binding.
                TextBox_Zasilenie_Bazowe.Text = e.Row.Cells(e.Row.Cells.Count - 3).Text
                Dim TextBox_Zasilenie_Niestandardowe As TextBox = TryCast(e.Row.FindControl("TextBox_Zasilenie_Niestandardowe"), TextBox)
                TextBox_Zasilenie_Niestandardowe.Text = e.Row.Cells(e.Row.Cells.Count - 2).Text

                If Session("Button_KNF") Then
                    TextBox_Zasilenie_Bazowe.Enabled = Not Session("Przeglad_Zs_Zbiorczo")
                    TextBox_Zasilenie_Niestandardowe.Enabled = Not Session("Przeglad_Zs_Zbiorczo")
                Else
                    TextBox_Zasilenie_Bazowe.Enabled = False
                    TextBox_Zasilenie_Niestandardowe.Enabled = False
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' This is the same direction toggle as the other grids, but without brackets, so the declared
    ''' sort expression is used as it stands.
    ''' </summary>
    Private Sub GridView_Zasilenie_Sorting(sender As Object, e As GridViewSortEventArgs) Handles GridView_Zasilenie.Sorting
        If Session("Przeglad_Zs_SORT_Kierunek") = "DESC" Then
            Session("Przeglad_Zs_SORT_Kierunek") = "ASC"
        Else
            Session("Przeglad_Zs_SORT_Kierunek") = "DESC"
        End If
        Session("Przeglad_Zs_SORT") = "" & e.SortExpression & " " & Session("Przeglad_Zs_SORT_Kierunek")
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    ''' <summary>
    ''' This writes one amount into Zs_Bazowa of every checked row, addressed by the Zs_ID in the
    ''' row's last cell. In grouped mode the rows carry -1 instead of a Zs_ID.
    ''' </summary>
    Protected Sub Button_Dodaj_Bazowa_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_Bazowa.Click
        For Each RowS As GridViewRow In GridView_Zasilenie.Rows
            Dim Zasilenie As Integer = 0
            Dim CheckBox_Zaznaczenie As CheckBox = TryCast(RowS.FindControl("CheckBox_Zaznaczenie"), CheckBox)
            If CheckBox_Zaznaczenie.Checked Then
                Try
                    ' The same text is parsed for every checked row, so a bad amount fails at the
                    ' first checked row, before any update.
                    Zasilenie = TextBox_Kwota_Zasilenia.Text
                Catch ex As Exception
                    ' An amount that is no number is marked and saves nothing; the page shows as posted.
                    TextBox_Kwota_Zasilenia.BackColor = Color.Red
                    Panel_Zestawienie.Visible = True
                    Return
                End Try
                Tabela_WykonajPolecenie("update JK_Zs set Zs_Bazowa = " & Zasilenie & " where Zs_ID = " & RowS.Cells(GridView_Zasilenie.Columns.Count - 1).Text, "WWW")

            End If
        Next
        ' The amount box is cleared before the reload.
        TextBox_Kwota_Zasilenia.Text = ""
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")

    End Sub

    ''' <summary>
    ''' This works like Button_Dodaj_Bazowa_Click but writes Zs_Niestandardowe.
    ''' </summary>
    Protected Sub Button_Dodaj_Dodatkowa_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_Dodatkowa.Click
        For Each RowS As GridViewRow In GridView_Zasilenie.Rows
            Dim Zasilenie As Integer = 0
            Dim CheckBox_Zaznaczenie As CheckBox = TryCast(RowS.FindControl("CheckBox_Zaznaczenie"), CheckBox)
            If CheckBox_Zaznaczenie.Checked Then
                Try
                    Zasilenie = TextBox_Kwota_Zasilenia.Text
                Catch ex As Exception
                    TextBox_Kwota_Zasilenia.BackColor = Color.Red
                    Panel_Zestawienie.Visible = True
                    Return
                End Try
                Tabela_WykonajPolecenie("update JK_Zs set Zs_Niestandardowe = " & Zasilenie & " where Zs_ID = " & RowS.Cells(GridView_Zasilenie.Columns.Count - 1).Text, "WWW")
            End If
        Next
        TextBox_Kwota_Zasilenia.Text = ""
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")

    End Sub

    Protected Sub GridView_Zasilenie_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GridView_Zasilenie.SelectedIndexChanged

    End Sub

    Protected Sub Button_Odswiez_Zasilenie_Click(sender As Object, e As EventArgs) Handles Button_Odswiez_Zasilenie.Click
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    ''' <summary>
    ''' This saves both text boxes of every row. Rows are written one by one, so a bad value stops
    ''' at that row, leaving the earlier rows already saved and marking the bad box red.
    ''' </summary>
    Protected Sub Button_Zapisz_Zasilenie_Click(sender As Object, e As EventArgs) Handles Button_Zapisz_Zasilenie.Click
        Dim Zasilenie_Bazowe As Integer = 0
        Dim Zasilenie_Niestandardowe As Integer = 0

        For Each RowS As GridViewRow In GridView_Zasilenie.Rows

            Zasilenie_Bazowe = 0
            Zasilenie_Niestandardowe = 0

            Dim TextBox_Zasilenie_Bazowe As TextBox = TryCast(RowS.FindControl("TextBox_Zasilenie_Bazowe"), TextBox)
            Try
                Zasilenie_Bazowe = TextBox_Zasilenie_Bazowe.Text
            Catch ex As Exception
                TextBox_Zasilenie_Bazowe.BackColor = Color.Red
                Panel_Zestawienie.Visible = True
                Return
            End Try


            Dim TextBox_Zasilenie_Niestandardowe As TextBox = TryCast(RowS.FindControl("TextBox_Zasilenie_Niestandardowe"), TextBox)
            Try
                Zasilenie_Niestandardowe = TextBox_Zasilenie_Niestandardowe.Text
            Catch ex As Exception
                TextBox_Zasilenie_Niestandardowe.BackColor = Color.Red
                Panel_Zestawienie.Visible = True
                Return
            End Try

            ' Both amounts are written together, by the Zs_ID in the row's last cell.
            Tabela_WykonajPolecenie("update JK_Zs set Zs_Bazowa = " & Zasilenie_Bazowe & ", " & _
                                    "Zs_Niestandardowe = " & Zasilenie_Niestandardowe & " where Zs_ID = " & RowS.Cells(GridView_Zasilenie.Columns.Count - 1).Text, "WWW")


        Next

        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    ''' <summary>
    ''' Each of these switches stores its state, and Page_Load builds or hides the matching panel
    ''' from it.
    ''' </summary>
    Protected Sub CheckBox_Pokaz_PPr_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_PPr.CheckedChanged
        Session("Przeglad_CheckBox_Pokaz_PPr") = CheckBox_Pokaz_PPr.Checked
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_PPo_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_PPo.CheckedChanged
        Session("Przeglad_CheckBox_Pokaz_PPo") = CheckBox_Pokaz_PPo.Checked
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_Zbiorcze_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Zbiorcze.CheckedChanged
        Session("Przeglad_CheckBox_Pokaz_Zbiorcze") = CheckBox_Pokaz_Zbiorcze.Checked
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    ''' <summary>
    ''' The stored value is the all-persons state; True hides the person list and removes the
    ''' single-person filter.
    ''' </summary>
    Protected Sub CheckBox_Wszystkie_Osoby_PPr_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Wszystkie_Osoby_PPr.CheckedChanged
        Session("Przeglad_DropDownList_Osoba_PPr") = CheckBox_Wszystkie_Osoby_PPr.Checked
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    Protected Sub CheckBox_Wszystkie_Osoby_PPo_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Wszystkie_Osoby_PPo.CheckedChanged
        Session("Przeglad_DropDownList_Osoba_PPo") = CheckBox_Wszystkie_Osoby_PPo.Checked
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    ''' <summary>
    ''' The stored value is restored into the list after the rebuild and used as the Pe_Osoba
    ''' filter.
    ''' </summary>
    Protected Sub DropDownList_Osoba_PPr_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_Osoba_PPr.SelectedIndexChanged
        Session("DropDownList_Osoba_PPr_SelectedValue") = DropDownList_Osoba_PPr.SelectedValue
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    Protected Sub DropDownList_Osoba_PPo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_Osoba_PPo.SelectedIndexChanged
        Session("DropDownList_Osoba_PPo_SelectedValue") = DropDownList_Osoba_PPo.SelectedValue
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    ''' <summary>
    ''' CheckBox1 switches between the grouped and per-month views of the Zbiorcze grid.
    ''' </summary>
    Protected Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        Session("Przeglad_Zs_Zbiorczo") = CheckBox1.Checked
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    ''' <summary>
    ''' In the grouped view this writes the same amount into Zs_Niestandardowe of every month row of
    ''' the region, year and quarter. For example 1000 in quarter index 1 sets months 4, 5 and 6 to
    ''' 1000 each, and each salon's grouped sum then shows 3000.
    ''' </summary>
    Protected Sub Button_Dodaj_Dodatkowa1_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_Dodatkowa1.Click
        Dim Zasilenie As Integer = 0
        Try
            Zasilenie = TextBox_Kwota_Zasilenia1.Text
        Catch ex As Exception
            TextBox_Kwota_Zasilenia1.BackColor = Color.Red
            Panel_Zestawienie.Visible = True
            Return
        End Try

        ' The quarter mapping repeats the one in Page_Load, so both must stay in step.
        Dim SQL_Kwartal_Zasilenia As String = ""
        Select Case Session("Przeglad_Kwartal")
            Case 0
                SQL_Kwartal_Zasilenia = "Zs_Miesiac in ( 1, 2, 3)"
            Case 1
                SQL_Kwartal_Zasilenia = "Zs_Miesiac in ( 4, 5, 6)"
            Case 2
                SQL_Kwartal_Zasilenia = "Zs_Miesiac in ( 7, 8, 9)"
            Case 3
                SQL_Kwartal_Zasilenia = "Zs_Miesiac in ( 10, 11, 12)"
        End Select

        Dim Rok As Integer
        ' The year is taken from the text box rather than from Session. When it is not a whole
        ' number, nothing is updated but the page still reloads.
        If Integer.TryParse(TextBox_Rok.Text.Trim, Rok) Then
            Tabela_WykonajPolecenie("update JK_Zs set Zs_Niestandardowe = " & Zasilenie & " where (Zs_Salon like '" & Session("Przeglad_Region") & "%') AND (Zs_Rok = " & Rok & ") AND (" & SQL_Kwartal_Zasilenia & ")", "WWW")
        End If

        TextBox_Kwota_Zasilenia1.Text = ""
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")

    End Sub


End Class
