Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Page for adding, editing or marking as deleted one row of JK_Operatorzy. The caller chooses the
''' mode through session flags set before redirecting here: OPE_Szczegoly_Dodaj for add,
''' OPE_Szczegoly_Kasowanie for deletion, OPE_Szczegoly_OSO_ID for the row, and OPE_Szczegoly_Load
''' must be True for the form to be filled.
''' </summary>
Public Class OPE_Szczegoly
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, postbacks included, but fills the controls only while
    ''' OPE_Szczegoly_Load is True, then clears that flag so later postbacks keep what the user
    ''' typed.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' jesli ktos wpisze bezposrednio adres strony to i tak nie bedzie mogl wejsc na nia bez zalogowania
        If Session("Użytkownik_ID") = 0 Or IsNothing(Session("Użytkownik_ID")) Then
            ' Response.Redirect with a single argument ends the response, so nothing below runs
            ' for a session without a user ID.
            Response.Redirect("Logowanie.aspx")
        End If

        ' Pobranie zawartosci Menu ze strony nadrzednej (Site.master)
        Master.FindControl("Button_KNF").Visible = False

        ' The three controls can be changed only when Session("Button_KNF") converts to True.
        RadioButtonList1.Enabled = Session("Button_KNF")
        CheckBox_Eksport_OPT.Enabled = Session("Button_KNF")
        ListBox1.Enabled = Session("Button_KNF")

        ' The deletion flag only changes the labels here; the form is loaded the same way, and
        ' Button_Zapisz_Click picks its delete branch from the same flag.
        If Session("OPE_Szczegoly_Kasowanie") <> True Then
            Button_Zapisz.Text = "Zapisz"
            Label24.Text = "SZCZEGÓŁY UŻYTKOWNIKA"
        Else
            Button_Zapisz.Text = "!!! UWAGA !!!   Skasuj tego Użytkownika"
            Label24.Text = "!!! KASOWANIE UZYTKOWNIKA !!! "
        End If

        ' Sprawdzamy czy to pierwsze wejscie

        If Session("OPE_Szczegoly_Load") = True Then

            ' Wybór kontrahenta

            If IsNothing(Session("OPE_Szczegoly_Pracownik_Szukaj")) Then
                ' An empty string is stored so the ToString call below does not fail on a missing
                ' session value.
                Session("OPE_Szczegoly_Pracownik_Szukaj") = ""
            End If

            Dim DT As New DataTable
            ' Wyświetlenie kontrahentów spełąjących warunki wyszukiwania

            ' Gdy nie ma szukaj

            If Session("OPE_Szczegoly_Pracownik_Szukaj").ToString.Trim = "" Then

                ' Without search text, every row with PRI_Typ = 1 is listed, sorted by the display
                ' text "[code] surname firstname". For example, code K1, surname X and first name
                ' Y give "[K1] X Y".
                DT = Tabela_Select("PRI_PraId, '[' + rtrim(PRI_Kod) + '] ' + rtrim( PRI_Nazwisko) + ' ' + rtrim( PRI_Imie1) as nazwisko", _
                                                     "CDN.Pracidx", _
                                   "(PRI_Typ = 1)", "nazwisko", "FIRMA")


            Else
                ' With search text, the same display expression is filtered with LIKE '%text%', so
                ' the text may match any part of the code or the names. Single quotes are doubled
                ' so they stay inside the SQL literal.
                DT = Tabela_Select("PRI_PraId, '[' + rtrim(PRI_Kod) + '] ' + rtrim( PRI_Nazwisko) + ' ' + rtrim( PRI_Imie1) as nazwisko", _
                                   "CDN.Pracidx", _
                                   "(PRI_Typ = 1) and '[' + rtrim(PRI_Kod) + '] ' + rtrim( PRI_Nazwisko) + ' ' + rtrim( PRI_Imie1) like '%" & Session("OPE_Szczegoly_Pracownik_Szukaj").ToString.Replace("'", "''") & "%'", "nazwisko", "FIRMA")
            End If

            ' Each item shows the display text and carries PRI_PraId as its value; the value is
            ' what gets saved as ParamT_8 and later used to preselect the item.
            ListBox1.DataSource = DT
            ListBox1.DataTextField = "nazwisko"
            ListBox1.DataValueField = "PRI_PraId"


            ListBox1.DataBind()

            ' jesli edycja to wczytaj dane

            If Session("OPE_Szczegoly_Dodaj") <> True Then

                ' Pobranie danych użytkownika z tabeli
                Dim DT_Opt As New DataTable

                ' Edit mode reads the row with ID OPE_Szczegoly_OSO_ID through the "WWW"
                ' connection, while the employee list came from "FIRMA".
                DT_Opt = Tabela_Select("*", "JK_Operatorzy", "ID = " & Session("OPE_Szczegoly_OSO_ID"), "", "WWW")

                ' Wyswietlenie danych użytkownika

                If DT_Opt.Rows.Count > 0 Then
                    Label1.Text = DT_Opt.Rows(0).Item("Operator")
                    CheckBox2.Enabled = Session("Button_KNF")
                    CheckBox2.Checked = DT_Opt.Rows(0).Item("Param_1")
                    TextBox_Login.Text = DT_Opt.Rows(0).Item("Operator")
                    ' The password box always starts empty; on save an empty box leaves the stored
                    ' hash unchanged.
                    TextBox_Haslo.Text = ""
                    ' The stored type maps to the radio index as 4 minus the type, so type 4 is
                    ' index 0 and type 1 is index 3. The type is kept in session because the save
                    ' handler reads it from there, not from the control.
                    RadioButtonList1.SelectedIndex = 4 - DT_Opt.Rows(0).Item("ParamT_1")
                    Session("OPE_Szczegoly_Typ") = DT_Opt.Rows(0).Item("ParamT_1")
                    ' A DBNull in Param_9 shows as unchecked, and the session copy gets the same
                    ' value.
                    CheckBox_Eksport_OPT.Checked = IIf(IsDBNull(DT_Opt.Rows(0).Item("Param_9")), False, DT_Opt.Rows(0).Item("Param_9"))
                    Session("Button_Eksport_OPT") = IIf(IsDBNull(DT_Opt.Rows(0).Item("Param_9")), False, DT_Opt.Rows(0).Item("Param_9"))
                    ' FindByValue returns Nothing when the saved ParamT_8 is not in the list, for
                    ' example when a search filter hides it. IndexOf then gives -1, which leaves
                    ' nothing selected. Appending "" turns a DBNull into an empty string.
                    ListBox1.SelectedIndex = ListBox1.Items.IndexOf(ListBox1.Items.FindByValue(DT_Opt.Rows(0).Item("ParamT_8") & ""))

                    ' For types above 1, with Button_Kontrolny False, the grid lists PracEtaty
                    ' employees whose centre is linked in CentraKierownicy to the employee in
                    ' ParamT_8, leaving out that employee. Val turns an empty or non-numeric
                    ' ParamT_8 into 0.
                    If DT_Opt.Rows(0).Item("ParamT_1") > 1 And Session("Button_Kontrolny") = False Then
                        Panel2.Visible = True
                        GridView2.AutoGenerateColumns = True
                        GridView2.DataSource = Tabela_Select("PRE_Kod as [Kod w Optimie], RTRIM(CDN.PracEtaty.PRE_Nazwisko) + ' ' + RTRIM(CDN.PracEtaty.PRE_Imie1) as [Oceniany]", "CDN.CentraKierownicy INNER JOIN CDN.Centra ON CDN.CentraKierownicy.CNK_CntId = CDN.Centra.CNT_CntId INNER JOIN CDN.PracEtaty ON CDN.Centra.CNT_CntId = CDN.PracEtaty.PRE_CntId", _
                                                             "(CDN.CentraKierownicy.CNK_PraId = " & Val(DT_Opt.Rows(0).Item("ParamT_8") & "") & ") AND (CDN.PracEtaty.PRE_PraId <> " & Val(DT_Opt.Rows(0).Item("ParamT_8") & "") & ")", "RTRIM(CDN.PracEtaty.PRE_Nazwisko) + ' ' + RTRIM(CDN.PracEtaty.PRE_Imie1)", "FIRMA")
                        GridView2.DataBind()
                    Else
                        Panel2.Visible = False
                    End If

                Else
                    ' When the row is gone, the form is reset as in add mode, but
                    ' OPE_Szczegoly_Typ keeps whatever value it already had.
                    Label1.Text = "Brak Użytkownika - może został skasowany na innym stanowisku."
                    CheckBox2.Enabled = False
                    CheckBox2.Checked = False
                    TextBox_Login.Text = ""
                    TextBox_Haslo.Text = ""
                    RadioButtonList1.SelectedIndex = 3
                    CheckBox_Eksport_OPT.Checked = False
                    ListBox1.SelectedIndex = -1
                    Panel2.Visible = False

                End If
            Else
                ' Dodawanie Opta
                Label1.Text = "Nowy Użytkownik"
                CheckBox2.Enabled = False
                CheckBox2.Checked = False
                TextBox_Login.Text = ""
                TextBox_Haslo.Text = ""
                RadioButtonList1.SelectedIndex = 3
                Session("OPE_Szczegoly_Typ") = 1 ' the type shown (Oceniany) is saved unless changed
                CheckBox_Eksport_OPT.Checked = False
                ListBox1.SelectedIndex = -1
                Panel2.Visible = False
            End If

            ' From here on, postbacks skip the reload. Only the search button sets the flag back
            ' to True.
            Session("OPE_Szczegoly_Load") = False

        End If

        Button_Zapisz.Focus()

    End Sub


    Protected Sub Button_Powrot_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Powrot.Click

        ' The deletion flag is cleared so the next visit opens in save mode unless the caller sets
        ' it again.
        Session("OPE_Szczegoly_Kasowanie") = False

        ' The return page depends on OPE_Szczegoly_Profil_Powrot, and that page's *_Load flag is
        ' set so it reloads its data.
        If Session("OPE_Szczegoly_Profil_Powrot") = True Then
            Session("Przeglad_Load") = True
            Response.Redirect("~/Przeglad.aspx")
        Else
            Session("Knf_Load") = True
            Response.Redirect("~/Knf.aspx")
        End If


    End Sub

    Protected Sub Button_Zapisz_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Zapisz.Click

        ' The save branch checks, in order, that an employee is selected, that any entered
        ' password passes validacja_Hasla with these arguments, and then adds or updates. Each
        ' failure marks one validator and stops without writing.
        If Session("OPE_Szczegoly_Kasowanie") <> True Then
            ' Sprawdzenie czy maj=ja prawa dosstepu
            If ListBox1.SelectedIndex = -1 Then
                CustomValidator2.IsValid = False
                Exit Sub
            End If

            If TextBox_Haslo.Text.Trim <> "" Then
                If validacja_Hasla(TextBox_Haslo.Text.Trim, 8, 1, 1, 1, 1) = False Then
                    CustomValidator4.IsValid = False
                    Exit Sub
                End If
            End If

            If Session("OPE_Szczegoly_Dodaj") = True Then
                ' A new user must get a password, while an edit may leave it empty.
                If TextBox_Haslo.Text.Trim = "" Then
                    CustomValidator3.IsValid = False
                    Exit Sub
                End If
                Dim TDT_Login As DataTable
                ' Test unikalności loginu
                TDT_Login = Tabela_Select("Operator", "JK_Operatorzy", "UPPER(Operator)='" & TextBox_Login.Text.Trim.ToUpper.Replace("'", "''") & "'", "", "WWW")
                If TDT_Login.Rows.Count > 0 Then
                    CustomValidator1.IsValid = False
                    Exit Sub
                End If
                CustomValidator1.IsValid = True

                ' Only the JK_KR_SHA1 result of the password is stored. ParamT_4 gets the list
                ' item's text, ParamT_8 its value, and both checkboxes are written as 1 or 0. The
                ' type comes from session, so it is 1 unless the radio list changed it.
                Tabela_Insert("INSERT into JK_Operatorzy " & _
                                           "(Aplikacja, Operator, Haslo, ParamT_1, ParamT_4, Param_1, ParamT_8, Param_9)" & _
                                  " values (N'JK_WWW_Pulpit_Premiowy', N'" & TextBox_Login.Text.Trim.Replace("'", "''") & "', N'" & JK_KR_SHA1(TextBox_Haslo.Text.Trim) & "','" & _
                                  Session("OPE_Szczegoly_Typ") & "','" & ListBox1.SelectedItem.Text.Trim.Replace("'", "''") & "'," & _
                                             IIf(CheckBox2.Checked = True, 1, 0) & ", N'" & ListBox1.SelectedValue.Trim.Replace("'", "''") & "'," & IIf(CheckBox_Eksport_OPT.Checked = True, 1, 0) & ")", "ID", "JK_Operatorzy", "WWW")

            Else
                ' Test unikalności loginu: ten sam login może mieć tylko edytowany użytkownik
                If Tabela_Select("ID", "JK_Operatorzy", "UPPER(Operator)='" & TextBox_Login.Text.Trim.ToUpper.Replace("'", "''") & "'", "", "WWW").Select("ID <> " & Session("OPE_Szczegoly_OSO_ID")).Length > 0 Then
                    ' The filter ID <> OPE_Szczegoly_OSO_ID drops the edited row itself, so
                    ' keeping one's own login passes and only another row with it fails.
                    CustomValidator1.IsValid = False
                    Exit Sub
                End If
                ' Aktualizacja
                Tabela_WykonajPolecenie("UPDATE JK_Operatorzy " & _
                                       "set Operator = N'" & TextBox_Login.Text.Trim.Replace("'", "''") & "' " & _
                                            IIf(TextBox_Haslo.Text.Trim <> "", ", Haslo = N'" & JK_KR_SHA1(TextBox_Haslo.Text.Trim) & "'", "") & _
                                            ", ParamT_1 = '" & Session("OPE_Szczegoly_Typ") & "'" & _
                                            ", ParamT_4 = N'" & ListBox1.SelectedItem.Text.Trim.Replace("'", "''") & "'" & _
                                            ", Param_1 = " & IIf(CheckBox2.Checked = True, 1, 0) & _
                                            ", ParamT_8 = N'" & ListBox1.SelectedValue.Trim.Replace("'", "''") & "'" & _
                                            ", Param_9 = " & IIf(CheckBox_Eksport_OPT.Checked = True, 1, 0) & _
                                        " where ID = " & Session("OPE_Szczegoly_OSO_ID"), "WWW")
            End If


            ' After a successful save, control returns the same way as Button_Powrot_Click.
            If Session("OPE_Szczegoly_Profil_Powrot") = True Then
                Session("Przeglad_Load") = True
                Response.Redirect("~/Przeglad.aspx")
            Else
                Session("Knf_Load") = True
                Response.Redirect("~/Knf.aspx")
            End If

        Else
            ' Jest to Kasowanie - Kasuje sie zmieniajac pole Param_1 w tabeli  JK_Operatorzy na wartosc 1

            Tabela_WykonajPolecenie("update JK_Operatorzy set Param_1 = 1 where " & _
                                    " ID = " & Session("OPE_Szczegoly_OSO_ID"), "WWW")
            ' Deletion only sets Param_1 to 1 and keeps the row. The flag is cleared so the next
            ' visit opens in save mode.
            Session("OPE_Szczegoly_Kasowanie") = False

            If Session("OPE_Szczegoly_Profil_Powrot") = True Then
                Session("Przeglad_Load") = True
                Response.Redirect("~/Przeglad.aspx")
            Else
                Session("Knf_Load") = True
                Response.Redirect("~/Knf.aspx")
            End If

        End If

    End Sub

    Protected Sub RadioButtonList1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonList1.SelectedIndexChanged
        ' This is the inverse of the mapping in Page_Load; index 0 gives type 4 and index 3 gives
        ' type 1.
        Session("OPE_Szczegoly_Typ") = 4 - RadioButtonList1.SelectedIndex
    End Sub

    Protected Sub Button_Kontrahent_Szukaj_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Kontrahent_Szukaj.Click

        ' The search goes through a redirect to this same page with the load flag set. Page_Load
        ' then rebuilds the list with the new filter and also reloads the other fields from the
        ' database, so unsaved edits are lost.
        Session("OPE_Szczegoly_Load") = True
        Session("Aktualny_Pracownik_ID") = ListBox1.SelectedValue
        Session("OPE_Szczegoly_Pracownik_Szukaj") = TextBox_Kontrahent_Szukaj.Text
        Response.Redirect("~/OPE_Szczegoly.aspx")

    End Sub

    Protected Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBox1.SelectedIndexChanged
        ' The chosen PRI_PraId is copied to session whenever the selection changes on a postback.
        Session("Aktualny_Pracownik_ID") = ListBox1.SelectedValue
    End Sub

    Protected Sub TextBox_Kontrahent_Szukaj_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox_Kontrahent_Szukaj.TextChanged

    End Sub

End Class
