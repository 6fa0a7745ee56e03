' Enters a bonus entry (Session "Wprowadzanie_Dodaj_CO" = "PPr") or a deduction entry for one
' employee of one shop into JK_Pe, or edits an existing entry. All form state lives in Session.
' Each change handler stores its value, sets Wprowadzanie_Load to True and redirects back to this
' page, and on that fresh GET Page_Load rebuilds every list and selection from Session and then
' clears the flag. Year and region come from the review page's Przeglad_ values and are locked,
' shops and staff come from the company tables, and reasons come from JK_PPr or JK_PPo. The entry
' date must fall in the chosen quarter and year, and a locked month hides the save button; saving
' inserts a new JK_Pe row and returns to Przeglad.aspx.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

''' <summary>
''' Holds no fields of its own, so everything that must survive the redirects is kept in Session
''' under Wprowadzanie_ keys.
''' </summary>
Public Class Wprowadzanie
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the form only on the GET that follows a redirect from one of the handlers below, with
    ''' the flag True and no postback; on an ordinary postback the controls keep their view state
    ''' and only the event handlers run.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A missing or zero user id sends the request to the login page; Response.Redirect ends
        ' the response here, so nothing below runs for it.
        If Session("Użytkownik_ID") = 0 Or IsNothing(Session("Użytkownik_ID")) Then

            Response.Redirect("Logowanie.aspx")

        End If

        'Wyłaczamy button raportow dla KNF
        ' The master page must contain Button_KNF; FindControl returns Nothing otherwise and this
        ' line throws.
        Master.FindControl("Button_KNF").Visible = False

        If Session("Wprowadzanie_Load") = True And IsPostBack = False Then

            ' This item is added first, so index 0 is the all-types choice; every later check of
            ' Wprowadzanie_Dodaj_Typ_Powodu = 0 relies on that position.
            Dim ListItemObject As New ListItem()
            ListItemObject.Text = "Wszystkie typy"
            ListItemObject.Selected = True
            RadioButtonList_Typ_Powodu.Items.Add(ListItemObject)
            Dim tabela As DataTable
            If Session("Wprowadzanie_Dodaj_CO") = "PPr" Then

                ' The GROUP BY rides in the where argument, so each distinct PPr_Kiedy of a
                ' non-archived reason comes back once and becomes one radio item after index 0.
                tabela = Tabela_Select("PPr_Kiedy as kiedy", "JK_PPr", "(PPr_Archiwalny <> 1) GROUP BY PPr_Kiedy", "", "WWW")

            Else

                tabela = Tabela_Select("PPo_Kiedy as kiedy", "JK_PPo", "(PPo_Archiwalny <> 1) GROUP BY PPo_Kiedy", "", "WWW")

            End If

            For Each row As DataRow In tabela.Rows


                ListItemObject = New ListItem()
                ListItemObject.Text = row("Kiedy")
                RadioButtonList_Typ_Powodu.Items.Add(ListItemObject)

            Next

            If IsNothing(Session("Wprowadzanie_Dodaj_Typ_Powodu")) = True Then

                Session("Wprowadzanie_Dodaj_Typ_Powodu") = 0

            End If

            ' The stored index survives the redirects; the default 0 selects all types.
            RadioButtonList_Typ_Powodu.SelectedIndex = Session("Wprowadzanie_Dodaj_Typ_Powodu")

            ' The year always follows the review page and cannot be typed, so the quarter check
            ' below compares against Przeglad_Rok.
            Session("Wprowadzanie_Dodaj_Rok") = Session("Przeglad_Rok")
            TextBox_Rok.Text = Session("Wprowadzanie_Dodaj_Rok")
            TextBox_Rok.Enabled = False


            ' The quarter is taken from the review page only when Session has none yet; after that
            ' DropDownList_Kwartal_SelectedIndexChanged owns it. Indexes 0 to 3 stand for the
            ' quarters in order, as the Select Case below reads them.
            If IsNothing(Session("Wprowadzanie_Dodaj_Kwartal")) = True Then

                Session("Wprowadzanie_Dodaj_Kwartal") = Session("Przeglad_Kwartal")

            End If

            DropDownList_Kwartal.SelectedIndex = Session("Wprowadzanie_Dodaj_Kwartal")

            ' Editing opens the entry in its own shop and date.
            If Session("Wprowadzanie_Edycja") Then
                ' Liczba turns a missing or non-numeric id into NULL, so Pe_ID = NULL matches no
                ' row and the shop and date in Session stay as they were.
                Dim tabela_wpis As DataTable = Tabela_Select("*", "JK_Pe", "Pe_ID = " & Liczba(Session("Wprowadzanie_Dodaj_Edycja_ID")), "", "WWW")
                If tabela_wpis.Rows.Count > 0 Then
                    Session("Wprowadzanie_Salon") = tabela_wpis.Rows(0)("Pe_Salon")
                    Session("Wprowadzanie_Dodaj_Data") = Format(tabela_wpis.Rows(0)("Pe_Data"), "yyyy-MM-dd")
                End If
            End If

            ' A missing date, and below a blank one, falls back to today in yyyy-MM-dd form, which
            ' the textbox and the Month and Year calls read back.
            If IsNothing(Session("Wprowadzanie_Dodaj_Data")) = True Then

                Session("Wprowadzanie_Dodaj_Data") = Format(Now, "yyyy-MM-dd")

            End If

            If Session("Wprowadzanie_Dodaj_Data").ToString.Trim = "" Then

                Session("Wprowadzanie_Dodaj_Data") = Format(Now, "yyyy-MM-dd")

            End If

            TextBox_Data_Oceny.Text = Session("Wprowadzanie_Dodaj_Data")


            If IsNothing(Session("Wprowadzanie_Dodaj_Data_Poprawna")) = True Then

                Session("Wprowadzanie_Dodaj_Data_Poprawna") = True

            End If

            ' Data_Poprawna is True only when the date's month lies in the chosen quarter and its
            ' year equals Wprowadzanie_Dodaj_Rok. Example: quarter index 1 covers months 4 to 6,
            ' so a date in month 5 of that year gives True and a date in month 7 gives False
            ' because 7 > 6. Any other index leaves the previous value.
            Select Case Session("Wprowadzanie_Dodaj_Kwartal")

                Case 0
                    Session("Wprowadzanie_Dodaj_Data_Poprawna") = Not ((Month(Session("Wprowadzanie_Dodaj_Data")) < 1 Or Month(Session("Wprowadzanie_Dodaj_Data")) > 3) Or (Year(Session("Wprowadzanie_Dodaj_Data")) <> Session("Wprowadzanie_Dodaj_Rok")))
                Case 1
                    Session("Wprowadzanie_Dodaj_Data_Poprawna") = Not ((Month(Session("Wprowadzanie_Dodaj_Data")) < 4 Or Month(Session("Wprowadzanie_Dodaj_Data")) > 6) Or (Year(Session("Wprowadzanie_Dodaj_Data")) <> Session("Wprowadzanie_Dodaj_Rok")))
                Case 2
                    Session("Wprowadzanie_Dodaj_Data_Poprawna") = Not ((Month(Session("Wprowadzanie_Dodaj_Data")) < 7 Or Month(Session("Wprowadzanie_Dodaj_Data")) > 9) Or (Year(Session("Wprowadzanie_Dodaj_Data")) <> Session("Wprowadzanie_Dodaj_Rok")))
                Case 3
                    Session("Wprowadzanie_Dodaj_Data_Poprawna") = Not ((Month(Session("Wprowadzanie_Dodaj_Data")) < 10 Or Month(Session("Wprowadzanie_Dodaj_Data")) > 12) Or (Year(Session("Wprowadzanie_Dodaj_Data")) <> Session("Wprowadzanie_Dodaj_Rok")))

            End Select


            ' Shows the wrong-date message only; the save button's visibility depends on the lock
            ' check further down.
            RequiredFieldValidator2.IsValid = Session("Wprowadzanie_Dodaj_Data_Poprawna")

            ' Despite the name, True means the month is open: the lock check below sets False when
            ' a blocking row exists, and the save button follows it.
            If IsNothing(Session("Wprowadzanie_Dodaj_Okres_Zablokowany")) = True Then

                Session("Wprowadzanie_Dodaj_Okres_Zablokowany") = True

            End If

            ' Both period values default from the entry date only when Session has none; the month
            ' index is the month minus one, so a date in month 3 selects index 2, the third item.
            If IsNothing(Session("Wprowadzanie_Dodaj_Rok_Uwzglednij")) = True Then

                Session("Wprowadzanie_Dodaj_Rok_Uwzglednij") = Year(Session("Wprowadzanie_Dodaj_Data"))

            End If

            TextBox_Rok_Uwzglednij.Text = Session("Wprowadzanie_Dodaj_Rok_Uwzglednij")

            If IsNothing(Session("Wprowadzanie_Dodaj_Miesiac_Uwzglednij")) = True Then

                Session("Wprowadzanie_Dodaj_Miesiac_Uwzglednij") = Month(Session("Wprowadzanie_Dodaj_Data")) - 1

            End If

            DropDownList_Misiac_Uwzglednij.SelectedIndex = Session("Wprowadzanie_Dodaj_Miesiac_Uwzglednij")

            ' Level-3 nodes of CDN.Centra fill the region list, keyed by CNT_AdresWezla.
            DropDownList_Region.DataSource = Tabela_Select("CNT_Nazwa as [Nazwa], CNT_AdresWezla ", "CDN.Centra", "CNT_Poziom = 3", "CNT_Kod", "FIRMA")
            DropDownList_Region.DataTextField = "nazwa"
            DropDownList_Region.DataValueField = "CNT_AdresWezla"
            DropDownList_Region.DataBind()

            If IsNothing(Session("Wprowadzanie_Region")) = True Then

                Session("Wprowadzanie_Region") = DropDownList_Region.SelectedValue

            End If

            ' Whatever was stored, the region is forced to the review page's region and the list
            ' is disabled, so the default taken just above is overwritten at once.
            DropDownList_Region.SelectedValue = Session("Przeglad_Region")
            Session("Wprowadzanie_Region") = Session("Przeglad_Region")

            DropDownList_Region.Enabled = False

            Dim tabela_salony As DataTable
            ' Shops are the level-4 nodes whose address starts with the region's address; Tekst
            ' doubles quotes so the LIKE pattern stays inside its literal.
            tabela_salony = Tabela_Select("CNT_Nazwa as [Nazwa], CNT_AdresWezla ", "CDN.Centra", "CNT_AdresWezla like '" & Tekst(Session("Wprowadzanie_Region")) & "%' and CNT_Poziom = 4", "CNT_Kod", "FIRMA")

            ' With no shops, neither staff nor reasons are loaded; the final else branch hides
            ' Save and raises CustomValidator_Salony.
            If tabela_salony.Rows.Count > 0 Then

                CustomValidator_Salony.IsValid = True

                DropDownList_Salon.DataSource = tabela_salony
                DropDownList_Salon.DataTextField = "nazwa"
                DropDownList_Salon.DataValueField = "CNT_AdresWezla"
                DropDownList_Salon.DataBind()


                If IsNothing(Session("Wprowadzanie_Salon")) = True Then

                    Session("Wprowadzanie_Salon") = DropDownList_Salon.SelectedValue

                End If

                DropDownList_Salon.SelectedValue = Session("Wprowadzanie_Salon")

                If IsNothing(Session("Wprowadzanie_Oceniany_Szukaj")) = True Then

                    Session("Wprowadzanie_Oceniany_Szukaj") = ""

                End If

                ' A pending search from Button_Szukaj takes the first person in Pracidx whose
                ' trimmed surname, a space and first name contain the text, with no filter by
                ' shop. The text is then cleared so the search runs once; with no match the
                ' earlier person stays.
                If Session("Wprowadzanie_Oceniany_Szukaj").ToString.Trim <> "" Then

                    Dim tabela_szukaj As DataTable
                    tabela_szukaj = Tabela_Select("PRI_PraId", My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx", "RTRIM(PRI_Nazwisko) + ' ' + RTRIM(PRI_Imie1) like '%" & Session("Wprowadzanie_Oceniany_Szukaj").ToString.Trim.Replace("'", "''") & "%'", "", "FIRMA")

                    If tabela_szukaj.Rows.Count > 0 Then

                        Session("Wprowadzanie_Oceniany") = tabela_szukaj.Rows(0)("PRI_PraId")

                    End If

                    Session("Wprowadzanie_Oceniany_Szukaj") = ""
                    TextBox_Oceniany_Szukaj.Text = ""

                End If


                Dim where As String = "1=0"

                ' The shop's address is turned into its CNT_CntId because the staff rows in
                ' PracEtaty are filtered by PRE_CntId.
                Dim tabela_cntid = Tabela_Select("CNT_CntId", "cdn.centra", "CNT_AdresWezla = '" & Tekst(Session("Wprowadzanie_Salon")) & "'", "", "FIRMA")

                where = "PRE_CntId = " & tabela_cntid.Rows(0)("CNT_CntId")
                ' Only staff rows with PRE_DataDo equal to the 2999-12-31 value are listed, and
                ' the id held in Session Użytkownik_Optima_Operator is left out.
                where = where & " and  (PRE_DataDo = CONVERT(DATETIME, '2999-12-31 00:00:00', 102)) and PRe_PraId <> " & Session("Użytkownik_Optima_Operator")

                Dim tabela_pracownicy As DataTable
                tabela_pracownicy = Tabela_Select("RTRIM(PRe_Nazwisko) + ' ' + RTRIM(PRe_Imie1) AS nazwisko,PRe_PraId ", My.Settings._Serwer_BazaFirmowa & ".CDN.PracEtaty", where, "RTRIM(PRe_Nazwisko) + ' ' + RTRIM(PRe_Imie1)", "FIRMA")

                If tabela_pracownicy.Rows.Count > 0 Then

                    CustomValidator_Oceniany.IsValid = True

                    DropDownList_Oceniany.DataSource = tabela_pracownicy
                    DropDownList_Oceniany.DataTextField = "nazwisko"
                    DropDownList_Oceniany.DataValueField = "PRe_PraId"
                    DropDownList_Oceniany.DataBind()

                    ' In edit mode the stored entry fills the form and the period and shop lists
                    ' are disabled, so the new row saved from it keeps the same period and shop.
                    If Session("Wprowadzanie_Edycja") Then

                        Dim tabela_edycja As DataTable = Tabela_Select("*", "JK_Pe", "Pe_ID = " & Liczba(Session("Wprowadzanie_Dodaj_Edycja_ID")), "", "WWW")
                        If tabela_edycja.Rows.Count > 0 Then

                            ' Pe_ZaOkres holds month text, a space and the year, as written at
                            ' save; the part before the first space selects the month item and the
                            ' rest becomes the year. Example: for a three-letter month word the
                            ' space is at position 4, so Mid(…,1,3) gives the word and Mid(…,5)
                            ' gives the year.
                            DropDownList_Misiac_Uwzglednij.Text = Mid(tabela_edycja.Rows(0)("Pe_ZaOkres"), 1, InStr(tabela_edycja.Rows(0)("Pe_ZaOkres"), " ") - 1)
                            DropDownList_Misiac_Uwzglednij.Enabled = False
                            TextBox_Rok_Uwzglednij.Text = Mid(tabela_edycja.Rows(0)("Pe_ZaOkres"), InStr(tabela_edycja.Rows(0)("Pe_ZaOkres"), " ") + 1)
                            TextBox_Rok_Uwzglednij.Enabled = False
                            DropDownList_Salon.Enabled = False
                            DropDownList_Oceniany.SelectedValue = tabela_edycja.Rows(0)("Pe_Osoba")
                            ' ListControl.Text returns the selected value, so this stores the
                            ' employee id, as the other handlers do.
                            Session("Wprowadzanie_Oceniany") = DropDownList_Oceniany.Text
                            TextBox_Data_Oceny.Text = Format(tabela_edycja.Rows(0)("Pe_Data"), "yyyy-MM-dd")
                            ' The entry's own reason is preselected only in the list of all types, where it is listed.
                            If Session("Wprowadzanie_Dodaj_Typ_Powodu") = 0 Then DropDownList_Powod.SelectedValue = tabela_edycja.Rows(0)("Pe_Powod")
                            TextBox_Uzasadnienie.Text = tabela_edycja.Rows(0)("Pe_Opis")

                        End If

                    Else

                        If IsNothing(Session("Wprowadzanie_Oceniany")) = True Then

                            Session("Wprowadzanie_Oceniany") = ""

                        End If

                        Try

                            ' Setting Text to a value missing from the list throws; the catch
                            ' ignores it and the first employee stays selected, for example after
                            ' a search matched someone outside this shop.
                            DropDownList_Oceniany.Text = Session("Wprowadzanie_Oceniany")

                        Catch ex As Exception

                            Dim blad = 0

                        End Try

                    End If

                    Dim where_powody As String = ""
                    If Session("Wprowadzanie_Dodaj_CO") = "PPr" Then

                        Label1.Text = "POWÓD PREMIOWY"
                        ' Reasons with PPr_Salonow = -1 are always offered. Those with PPr_Salonow
                        ' = 1 drop out once a bonus entry (Pe_Typ = 1) for that reason exists in
                        ' the same month and year for any shop whose address starts with the
                        ' region's address, so each is given at most once per region per month. The
                        ' entry being edited doesn't count, so it keeps its own reason.
                        where_powody = "((PPr_Salonow = -1) AND (PPr_Archiwalny = 0)) or ((PPr_Salonow = 1) AND (PPr_Archiwalny = 0) AND (NOT EXISTS (SELECT Pe_ID FROM JK_Pe WHERE (Pe_Typ = 1) AND (MONTH(Pe_Data) = " & Month(Session("Wprowadzanie_Dodaj_Data")) & ") AND (YEAR(Pe_Data) = " & Year(Session("Wprowadzanie_Dodaj_Data")) & ") AND (Pe_Powod = JK_PPr.PPr_ID)  AND (Pe_Salon LIKE N'" & Tekst(Session("Wprowadzanie_Region")) & "%')" & IIf(Session("Wprowadzanie_Edycja"), " AND (Pe_ID <> " & Liczba(Session("Wprowadzanie_Dodaj_Edycja_ID")) & ")", "") & "))) "
                        ' When a type other than index 0 is chosen, only reasons whose PPr_Kiedy
                        ' equals that radio item's text remain.
                        where_powody = "(" & where_powody & ")" & IIf(Session("Wprowadzanie_Dodaj_Typ_Powodu") = 0, "", " and PPr_Kiedy = '" & Tekst(RadioButtonList_Typ_Powodu.SelectedItem.Text) & "'")

                        ' The shown text joins the reason code and its points in brackets; the
                        ' value is PPr_ID, which the save handler uses to look the points up
                        ' again.
                        DropDownList_Powod.DataSource = Tabela_Select("PPr_Opis, PPr_ID,   PPr_Powod + '   [' + cast(PPr_Wartosc as nvarchar(10)) + ' PKT]' as kod", "JK_PPr", where_powody, "PPr_Powod", "WWW")
                        DropDownList_Powod.DataTextField = "kod"
                        DropDownList_Powod.DataValueField = "PPr_ID"

                        ' The period panel is hidden for bonuses, yet the save handler still
                        ' writes Pe_ZaOkres from its controls, which keep their defaults.
                        Panel_Uwzgledniaj.Visible = False

                    Else

                        Label1.Text = "POTRĄCENIE"
                        ' Deductions have no once-per-region rule: every non-archived reason is
                        ' offered, narrowed by PPo_Kiedy in the same way.
                        where_powody = "PPo_Archiwalny <> 1 "
                        where_powody = "(" & where_powody & ")" & IIf(Session("Wprowadzanie_Dodaj_Typ_Powodu") = 0, "", " and PPo_Kiedy = '" & Tekst(RadioButtonList_Typ_Powodu.SelectedItem.Text) & "'")

                        DropDownList_Powod.DataSource = Tabela_Select("PPo_Opis, PPo_ID,  PPo_Powod + '  [' + cast(PPo_Wartosc as nvarchar(10)) + ' PLN]' as kod", "JK_PPo", where_powody, "PPo_Powod", "WWW")
                        DropDownList_Powod.DataTextField = "kod"
                        DropDownList_Powod.DataValueField = "PPo_ID"

                        Panel_Uwzgledniaj.Visible = True

                    End If

                    DropDownList_Powod.DataBind()


                    ' A reason cleared by the type or quarter handlers falls back to the first
                    ' item of the freshly bound list.
                    If IsNothing(Session("Wprowadzanie_Powod")) = True Then

                        Session("Wprowadzanie_Powod") = DropDownList_Powod.SelectedValue

                    End If

                    DropDownList_Powod.SelectedValue = Session("Wprowadzanie_Powod")


                    Dim tabela_powod As New DataTable
                    If Session("Wprowadzanie_Dodaj_CO") = "PPr" Then

                        ' The description is looked up by the stored id; an empty or non-numeric
                        ' id becomes NULL through Liczba and leaves the label blank.
                        tabela_powod = Tabela_Select("PPr_Opis as opis", "JK_PPr", "PPr_ID = " & Liczba(Session("Wprowadzanie_Powod")), "PPr_Powod", "WWW")

                    Else

                        tabela_powod = Tabela_Select("PPo_Opis as opis", "JK_PPo", "PPo_ID = " & Liczba(Session("Wprowadzanie_Powod")), "PPo_Powod", "WWW")

                    End If

                    If tabela_powod.Rows.Count > 0 Then

                        Label_Powod.Text = tabela_powod.Rows(0)("opis")

                    Else

                        Label_Powod.Text = ""

                    End If

                    ' Loads the selected person's employment dates; unlike
                    ' DropDownList_Oceniany_SelectedIndexChanged, a NULL date leaves its box as it
                    ' was instead of clearing it.
                    Dim tabela_daty As DataTable = Tabela_Select("PRE_ZatrudnionyOd, PRE_ZatrudnionyDo", My.Settings._Serwer_BazaFirmowa & ".CDN.PracEtaty", "(PRE_PraId = " & Liczba(DropDownList_Oceniany.SelectedValue) & ") AND (PRE_DataDo = CONVERT(DATETIME, '2999-12-31 00:00:00', 102))", "", "FIRMA")
                    Try

                        If tabela_daty.Rows.Count > 0 Then

                            If Not IsDBNull(tabela_daty.Rows(0)("PRE_ZatrudnionyOd")) Then

                                TextBox_Data_zatr_od.Text = Format(tabela_daty.Rows(0)("PRE_ZatrudnionyOd"), "yyyy-MM-dd")

                            End If

                            If Not IsDBNull(tabela_daty.Rows(0)("PRE_ZatrudnionyDo")) Then

                                TextBox_Data_zatr_do.Text = Format(tabela_daty.Rows(0)("PRE_ZatrudnionyDo"), "yyyy-MM-dd")

                            End If

                        End If

                    Catch ex As Exception

                    End Try


                    ' Looks for a Blokada = 1 row in view_blokady for the date's yyyy-MM, the
                    ' region and the shop, passing Pe_Typ 2 when entering PPr and 1 otherwise; any
                    ' such row locks the month.
                    Dim tabela_blokada As DataTable = Tabela_Select("rok_miesiac", "view_blokady", "rok_miesiac = '" & Format(CDate(Session("Wprowadzanie_Dodaj_Data")), "yyyy-MM") & "' and Region = '" & Tekst(Session("Wprowadzanie_Region")) & "' and Salon = '" & Tekst(Session("Wprowadzanie_Salon")) & "' and Pe_Typ = " & IIf(Session("Wprowadzanie_Dodaj_CO") = "PPr", 2, 1) & " and Blokada = 1", "", "WWW")

                    If tabela_blokada.Rows.Count > 0 Then

                        Session("Wprowadzanie_Dodaj_Okres_Zablokowany") = False

                    Else

                        Session("Wprowadzanie_Dodaj_Okres_Zablokowany") = True

                    End If

                    RequiredFieldValidator3.IsValid = Session("Wprowadzanie_Dodaj_Okres_Zablokowany")

                    ' Save is offered only for an open month, whatever the date check said.
                    If Session("Wprowadzanie_Dodaj_Okres_Zablokowany") = False Then

                        Button_Zapisz.Visible = False

                    Else

                        Button_Zapisz.Visible = True

                    End If

                    ' Clearing the flag stops a plain reload or postback from rebuilding the form
                    ' over what the user has picked.
                    Session("Wprowadzanie_Load") = False

                    Button_Zapisz.Focus()


                Else

                    ' A shop with no listed staff leaves the flag True and hides Save.
                    Button_Zapisz.Visible = False
                    CustomValidator_Oceniany.IsValid = False

                End If

            Else

                Button_Zapisz.Visible = False
                CustomValidator_Salony.IsValid = False

            End If


        End If

    End Sub

    ''' <summary>
    ''' Builds one INSERT whose values must follow the order of pola exactly, so a new column goes
    ''' into both at the same place. Any exception, such as CLng on an empty selection, ends in the
    ''' Catch before the edit branch runs.
    ''' </summary>
    Protected Sub Button_Zapisz_Click(sender As Object, e As System.EventArgs) Handles Button_Zapisz.Click

        Try

            Dim pola As String = "Pe_Typ, Pe_Powod, Pe_Data, Pe_Wartosc, Pe_Osoba, Pe_Opis, Pe_Operator, Pe_ZaOkres, Pe_Region, Pe_Salon, Pe_DateTime"
            Dim wartosci As String = ""
            ' Pe_Typ is 1 for a bonus and 2 for a deduction.
            wartosci = wartosci & IIf(Session("Wprowadzanie_Dodaj_CO") = "PPr", 1, 2) & ","
            ' CLng both checks and formats the id; a non-numeric selection throws before any SQL
            ' runs.
            wartosci = wartosci & CLng(DropDownList_Powod.SelectedValue) & ","
            wartosci = wartosci & "'" & TextBox_Data_Oceny.Text.Replace("'", "''") & "',"

            ' The amount is read from the reason table at save time rather than from the list
            ' text, so the stored Pe_Wartosc is the reason's current value, or 0 when the reason
            ' row is not found.
            Dim tabela_wartosc_powod As New DataTable

            If Session("Wprowadzanie_Dodaj_CO") = "PPr" Then

                tabela_wartosc_powod = Tabela_Select("PPr_Wartosc as wartosc", "JK_PPr", "(PPr_ID = " & Liczba(DropDownList_Powod.SelectedValue) & ")", "", "WWW")

            Else

                tabela_wartosc_powod = Tabela_Select("PPo_Wartosc as wartosc", "JK_PPo", "(PPo_ID = " & Liczba(DropDownList_Powod.SelectedValue) & ")", "", "WWW")

            End If

            If tabela_wartosc_powod.Rows.Count > 0 Then

                wartosci = wartosci & tabela_wartosc_powod.Rows(0)("wartosc") & ","

            Else

                wartosci = wartosci & 0 & ","

            End If

            wartosci = wartosci & CLng(DropDownList_Oceniany.SelectedValue) & ","
            wartosci = wartosci & "N'" & TextBox_Uzasadnienie.Text.Replace("'", "''") & "',"
            ' The operator is the logged-in user's id, which Page_Load requires to be present.
            wartosci = wartosci & Session("Użytkownik_ID") & ","
            ' Writes the month item's text, a space and the year text; the edit branch of
            ' Page_Load splits this back at the first space.
            wartosci = wartosci & "N'" & Tekst(DropDownList_Misiac_Uwzglednij.SelectedItem.Text) & " " & TextBox_Rok_Uwzglednij.Text.Replace("'", "''") & "',"
            wartosci = wartosci & "N'" & Tekst(DropDownList_Region.SelectedValue.Trim) & "',"
            wartosci = wartosci & "N'" & Tekst(DropDownList_Salon.SelectedValue.Trim) & "',"
            wartosci = wartosci & "getdate()"

            ' Tabela_WykonajPolecenie gives 0 when the statement fails.
            If Tabela_WykonajPolecenie("INSERT INTO JK_Pe (" & pola & ") VALUES (" & wartosci & ")", "WWW") = 0 Then Throw New Exception("INSERT JK_Pe")

            If Session("Wprowadzanie_Edycja") Then

                ' Editing never changes the old row: once the new row is inserted, the old one is
                ' marked archived, so earlier versions stay in JK_Pe.
                Tabela_WykonajPolecenie("update JK_Pe set Pe_Archiwalny = 1 where Pe_ID = " & CLng(Session("Wprowadzanie_Dodaj_Edycja_ID")), "WWW")

            End If

            ' Clearing the edit flag makes the next visit to this page a new entry.
            Session("Wprowadzanie_Edycja") = False

            Session("Przeglad_Load") = True
            Response.Redirect("~/Przeglad.aspx")

        Catch ex As Exception

            ' A failed save is shown on the page; nothing was archived.
            CustomValidator_Zapis.IsValid = False

        End Try

    End Sub

    ''' <summary>
    ''' Leaves without saving; it clears edit mode and sets Przeglad_Load the same way a successful
    ''' save does.
    ''' </summary>
    Protected Sub Button_Powrot_Click(sender As Object, e As System.EventArgs) Handles Button_Powrot.Click

        Session("Wprowadzanie_Edycja") = False

        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")

    End Sub

    ''' <summary>
    ''' The search itself runs during the rebuild, when Page_Load reads
    ''' Wprowadzanie_Oceniany_Szukaj, picks a match and clears it. The current person is stored
    ''' first, so that person stays selected when nothing matches.
    ''' </summary>
    Protected Sub Button_Szukaj_Click(sender As Object, e As System.EventArgs) Handles Button_Szukaj.Click

        Session("Wprowadzanie_Load") = True

        Session("Wprowadzanie_Oceniany") = DropDownList_Oceniany.SelectedValue
        Session("Wprowadzanie_Oceniany_Szukaj") = TextBox_Oceniany_Szukaj.Text

        Response.Redirect("~/Wprowadzanie.aspx")

    End Sub

    ''' <summary>
    ''' Changes only the stored person and the two employment-date boxes, with no redirect; here a
    ''' NULL date clears its box.
    ''' </summary>
    Protected Sub DropDownList_Oceniany_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_Oceniany.SelectedIndexChanged

        Session("Wprowadzanie_Oceniany") = DropDownList_Oceniany.SelectedValue

        Dim tabela_daty As DataTable = Tabela_Select("PRE_ZatrudnionyOd, PRE_ZatrudnionyDo", My.Settings._Serwer_BazaFirmowa & ".CDN.PracEtaty", "(PRE_PraId = " & Liczba(DropDownList_Oceniany.SelectedValue) & ") AND (PRE_DataDo = CONVERT(DATETIME, '2999-12-31 00:00:00', 102))", "", "FIRMA")
        If tabela_daty.Rows.Count > 0 Then

            If Not IsDBNull(tabela_daty.Rows(0)("PRE_ZatrudnionyOd")) Then

                TextBox_Data_zatr_od.Text = Format(tabela_daty.Rows(0)("PRE_ZatrudnionyOd"), "yyyy-MM-dd")

            Else

                TextBox_Data_zatr_od.Text = ""

            End If

            If Not IsDBNull(tabela_daty.Rows(0)("PRE_ZatrudnionyDo")) Then

                TextBox_Data_zatr_do.Text = Format(tabela_daty.Rows(0)("PRE_ZatrudnionyDo"), "yyyy-MM-dd")

            Else

                TextBox_Data_zatr_do.Text = ""

            End If

        End If

    End Sub

    ''' <summary>
    ''' Redirects so that Page_Load rebinds the list and shows the new reason's description.
    ''' </summary>
    Protected Sub DropDownList_Powod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_Powod.SelectedIndexChanged

        Session("Wprowadzanie_Powod") = DropDownList_Powod.SelectedValue

        Session("Wprowadzanie_Load") = True
        Response.Redirect("~/Wprowadzanie.aspx")

    End Sub

    ''' <summary>
    ''' A different region resets the entry date to today; Page_Load then forces the region back to
    ''' Przeglad_Region during the rebuild.
    ''' </summary>
    Protected Sub DropDownList_Region_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_Region.SelectedIndexChanged

        If Session("Wprowadzanie_Region") <> DropDownList_Region.SelectedValue Then

            Session("Wprowadzanie_Dodaj_Data") = Format(Now, "yyyy-MM-dd")
            TextBox_Data_Oceny.Text = Session("Wprowadzanie_Dodaj_Data")

        End If

        Session("Wprowadzanie_Region") = DropDownList_Region.SelectedValue

        Session("Wprowadzanie_Load") = True
        Response.Redirect("~/Wprowadzanie.aspx")

    End Sub

    Protected Sub DropDownList_Salon_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_Salon.SelectedIndexChanged

        ' A different shop resets the entry date to today; the rebuild then reloads the staff list
        ' and rechecks the lock for the new shop.
        If Session("Wprowadzanie_Salon") <> DropDownList_Salon.SelectedValue Then

            Session("Wprowadzanie_Dodaj_Data") = Format(Now, "yyyy-MM-dd")
            TextBox_Data_Oceny.Text = Session("Wprowadzanie_Dodaj_Data")

        End If

        Session("Wprowadzanie_Salon") = DropDownList_Salon.SelectedValue
        Session("Wprowadzanie_Load") = True
        Response.Redirect("~/Wprowadzanie.aspx")

    End Sub

    Protected Sub DropDownList_Misiac_Uwzglednij_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_Misiac_Uwzglednij.SelectedIndexChanged

        ' Only stores the index; it reaches the list on the next rebuild, and the save handler
        ' reads the control directly.
        Session("Wprowadzanie_Dodaj_Miesiac_Uwzglednij") = DropDownList_Misiac_Uwzglednij.SelectedIndex

    End Sub

    Protected Sub TextBox_Rok_Uwzglednij_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Rok_Uwzglednij.TextChanged

        ' Stored as typed and shown again on the next rebuild.
        Session("Wprowadzanie_Dodaj_Rok_Uwzglednij") = TextBox_Rok_Uwzglednij.Text

    End Sub

    Protected Sub TextBox_Data_Oceny_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Data_Oceny.TextChanged

        ' A text that is no date is flagged as a wrong date and not taken; saving stays hidden until
        ' a date is typed.
        If TextBox_Data_Oceny.Text.Trim <> "" And Not IsDate(TextBox_Data_Oceny.Text) Then
            RequiredFieldValidator2.IsValid = False
            Button_Zapisz.Visible = False
            Return
        End If

        ' After the check above, the text is either blank or a date, and a blank falls back to
        ' today, so the Month, Year and CDate calls below always get a date.
        Session("Wprowadzanie_Dodaj_Data") = TextBox_Data_Oceny.Text

        If Session("Wprowadzanie_Dodaj_Data").ToString.Trim = "" Then

            Session("Wprowadzanie_Dodaj_Data") = Format(Now, "yyyy-MM-dd")
            TextBox_Data_Oceny.Text = Session("Wprowadzanie_Dodaj_Data")

        End If

        ' Same quarter rule as in Page_Load, applied here so that Session holds the result before
        ' the redirect.
        Select Case Session("Wprowadzanie_Dodaj_Kwartal")

            Case 0
                Session("Wprowadzanie_Dodaj_Data_Poprawna") = Not ((Month(Session("Wprowadzanie_Dodaj_Data")) < 1 Or Month(Session("Wprowadzanie_Dodaj_Data")) > 3) Or (Year(Session("Wprowadzanie_Dodaj_Data")) <> Session("Wprowadzanie_Dodaj_Rok")))
            Case 1
                Session("Wprowadzanie_Dodaj_Data_Poprawna") = Not ((Month(Session("Wprowadzanie_Dodaj_Data")) < 4 Or Month(Session("Wprowadzanie_Dodaj_Data")) > 6) Or (Year(Session("Wprowadzanie_Dodaj_Data")) <> Session("Wprowadzanie_Dodaj_Rok")))
            Case 2
                Session("Wprowadzanie_Dodaj_Data_Poprawna") = Not ((Month(Session("Wprowadzanie_Dodaj_Data")) < 7 Or Month(Session("Wprowadzanie_Dodaj_Data")) > 9) Or (Year(Session("Wprowadzanie_Dodaj_Data")) <> Session("Wprowadzanie_Dodaj_Rok")))
            Case 3
                Session("Wprowadzanie_Dodaj_Data_Poprawna") = Not ((Month(Session("Wprowadzanie_Dodaj_Data")) < 10 Or Month(Session("Wprowadzanie_Dodaj_Data")) > 12) Or (Year(Session("Wprowadzanie_Dodaj_Data")) <> Session("Wprowadzanie_Dodaj_Rok")))

        End Select


        'Sprawdzenie czy okres jest zablokowany
        Dim tabela_blokada As DataTable = Tabela_Select("rok_miesiac", "view_blokady", "rok_miesiac = '" & Format(CDate(Session("Wprowadzanie_Dodaj_Data")), "yyyy-MM") & "' and Region = '" & Tekst(Session("Wprowadzanie_Region")) & "' and Salon = '" & Tekst(Session("Wprowadzanie_Salon")) & "' and Pe_Typ = " & IIf(Session("Wprowadzanie_Dodaj_CO") = "PPr", 2, 1) & " and Blokada = 1", "", "WWW")

        If tabela_blokada.Rows.Count > 0 Then

            Session("Wprowadzanie_Dodaj_Okres_Zablokowany") = False

        Else

            Session("Wprowadzanie_Dodaj_Okres_Zablokowany") = True

        End If

        ' These IsValid values are lost with the redirect below; Page_Load recomputes both from
        ' Session on the rebuild.
        RequiredFieldValidator3.IsValid = Session("Wprowadzanie_Dodaj_Okres_Zablokowany")
        RequiredFieldValidator2.IsValid = Session("Wprowadzanie_Dodaj_Data_Poprawna")

        Session("Wprowadzanie_Load") = True
        Response.Redirect("~/Wprowadzanie.aspx")

    End Sub

    Protected Sub RadioButtonList_Typ_Powodu_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioButtonList_Typ_Powodu.SelectedIndexChanged

        ' Clearing the reason makes Page_Load select the first reason of the newly filtered list.
        Session("Wprowadzanie_Powod") = Nothing
        Session("Wprowadzanie_Dodaj_Typ_Powodu") = RadioButtonList_Typ_Powodu.SelectedIndex
        Session("Wprowadzanie_Load") = True
        Response.Redirect("~/Wprowadzanie.aspx")

    End Sub

    Private Sub Wprowadzanie_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender

        ' Copies the session value into view state on every render, so the page carries back the
        ' value Session held when it was drawn.
        ViewState("Check_Page_Refresh_Wprowadzanie") = Session("Check_Page_Refresh_Wprowadzanie")

    End Sub

    Protected Sub DropDownList_Kwartal_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_Kwartal.SelectedIndexChanged

        ' Clears the reason and keeps the current type index, then rebuilds so that the date is
        ' checked against the new quarter.
        Session("Wprowadzanie_Dodaj_Kwartal") = DropDownList_Kwartal.SelectedIndex
        Session("Wprowadzanie_Powod") = Nothing
        Session("Wprowadzanie_Dodaj_Typ_Powodu") = RadioButtonList_Typ_Powodu.SelectedIndex

        Session("Wprowadzanie_Load") = True
        Response.Redirect("~/Wprowadzanie.aspx")

    End Sub

    ''' <summary>
    ''' Turns a value into an integer literal for SQL, or the word NULL when it does not parse. For
    ''' example, "42" gives 42, while Nothing, "" or "4a" give NULL, so a comparison with the result
    ''' matches no row.
    ''' </summary>
    Private Shared Function Liczba(ByVal wartosc As Object) As String

        Dim n As Long
        If Long.TryParse(Convert.ToString(wartosc), n) Then
            Return n.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return "NULL"

    End Function

    ''' <summary>
    ''' Doubles single quotes so the value stays inside a quoted SQL literal; for example, a'b
    ''' becomes a''b, and Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function Tekst(ByVal wartosc As Object) As String

        Return Convert.ToString(wartosc).Replace("'", "''")

    End Function

End Class
