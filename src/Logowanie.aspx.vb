Imports System.Web.UI.WebControls
Imports JK_Bibliotekax_3_5
Imports JK_Bibliotekax_3_5.Module_JK_Funkcje
Public Class Logowanie
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each time this page is constructed, it stores itself in the shared
    ''' GenerujDokumenty._GarlaTo_WS_Optima field, so that field holds the most recently constructed
    ''' page instance.
    ''' </summary>
    Public Sub New()
        GenerujDokumenty._GarlaTo_WS_Optima = Me
    End Sub

    ''' <summary>
    ''' Load also runs on the postback that carries the login button click, and it runs before the
    ''' click handler. The session is therefore wiped and the master page's logged-in controls are
    ''' hidden before every login attempt, so the click handler always rebuilds the user's session
    ''' from scratch.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Master.FindControl("Label_Zalogowany_Jako").Visible = False
        Master.FindControl("Button_WYLOGUJ").Visible = False
        Master.FindControl("Button_KNF").Visible = False

        Master.FindControl("Button_Profil").Visible = False



        Session.Clear()

        ' These setup calls run on every request, including the login postback, so they are done
        ' before Tabela_Select is used in the click handler.
        Ustal_PolaczeniaWWW()
        Ustal_PolaczeniaFirmowa()
        Ustal_PolaczeniaKNF()
        Tabele_SQL()
        Funkcje_SQL()

        Session("Uzytkownik_Load") = False
        TextBox_USER_Logowanie.Focus()

    End Sub

    ''' <summary>
    ''' The handler looks up the operator by login and then takes one of four outcomes. If no row is
    ''' found, if the user is blocked or if the password is wrong, it resets the rights flags,
    ''' stores a message in the session and redirects to Wylogowano.aspx. On success it fills the
    ''' session from the row and redirects to Przeglad.aspx.
    ''' </summary>
    Protected Sub Button_Logowanie_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Logowanie.Click
        Dim dw As DataTable
        Session("_Użytkownik_Zablokowany") = False
        ' The login is upper-cased and single quotes are doubled, so O'Neil becomes 'O''NEIL'
        ' inside the literal. Only the first matching row is used later.
        dw = Tabela_Select("*", "JK_Operatorzy", "Aplikacja='JK_WWW_Pulpit_Premiowy' and Operator='" & TextBox_USER_Logowanie.Text.ToUpper.Replace("'", "''") & "'", "", "WWW")

        If dw.Rows.Count <> 0 Then
            ' Param_1 holds the blocked flag. It is copied into the session before any password
            ' check.
            Session("_Użytkownik_Zablokowany") = dw.Rows(0).Item("Param_1")
            Session("Button_Profil") = False
            Session("OPE_Szczegoly_Profil_Powrot") = False



            If Session("_Użytkownik_Zablokowany") = False Then
                ' The password is checked in one of two formats. A stored value exactly 40
                ' characters long is compared with JK_KR_SHA1 of the trimmed input. A shorter
                ' value is decoded with JK_Kr and compared with the plain trimmed input.
                If ((JK_KR_SHA1(TextBox_Haslo_Logowanie.Text.Trim) <> dw.Rows(0).Item("Haslo").ToString.Trim) And dw.Rows(0).Item("Haslo").ToString.Trim.Length = 40) Or ((TextBox_Haslo_Logowanie.Text.Trim <> JK_Kr(dw.Rows(0).Item("Haslo"), False, "")) And (JK_Kr(dw.Rows(0).Item("Haslo"), False, "").Length < 40)) Then
                    Session("_Użytkownik_Zablokowany_Text") = "Błędne hasło użytkownika!"
                    Session("_Użytkownik_Zablokowany") = True
                    Session("Użytkownik_ID") = 0
                    Session("Button_Eksport_OPT") = False
                    Session("Button_KNF") = False
                    Session("Button_Kontrolny") = False
                    Session("Button_Kierownik") = False

                    Session("Użytkownik_Typ") = 0
                    Session("Użytkownik_Optima") = Nothing
                    Session("Użytkownik_Optima_Operator") = -1
                    ' Response.Redirect with a URL alone ends the response, so nothing after this
                    ' runs.
                    Response.Redirect("~/Wylogowano.aspx")
                Else
                    Session("Użytkownik_ID") = dw.Rows(0).Item("ID")
                    Session("Użytkownik_Osoba") = dw.Rows(0).Item("Operator")

                    Session("Użytkownik_Optima") = dw.Rows(0).Item("ParamT_5") & ""
                    Session("Użytkownik_Kolumny") = dw.Rows(0).Item("ParamT_6") & ""

                    ' A DBNull in Param_9 means no export right.
                    Session("Button_Eksport_OPT") = IIf(IsDBNull(dw.Rows(0).Item("Param_9")) = True, False, dw.Rows(0).Item("Param_9"))
                    ' ParamT_1 gives cumulative rights tiers. For example, 3 enables Kierownik and
                    ' Kontrolny but not KNF, while 1 or less enables none.
                    Session("Button_KNF") = dw.Rows(0).Item("ParamT_1") > 3
                    Session("Button_Kontrolny") = dw.Rows(0).Item("ParamT_1") > 2
                    Session("Button_Kierownik") = dw.Rows(0).Item("ParamT_1") > 1

                    Session("Użytkownik_Typ") = dw.Rows(0).Item("ParamT_1") & ""
                    Session("Użytkownik_Optima_Operator") = dw.Rows(0).Item("ParamT_8") & ""

                    Session("Button_Profil") = True
                    Session("Button_Cennik") = False
                    Session("Button_Zamowienia") = True

                    Session("Przeglad_Load") = True

                    ' Stored values shorter than 40 characters are replaced with the JK_KR_SHA1
                    ' hash of the entered password. Later logins then take the hash branch of the
                    ' check above.
                    If dw.Rows(0).Item("Haslo").ToString.Trim.Length < 40 Then
                        Tabela_WykonajPolecenie("UPDATE JK_Operatorzy set Haslo = N'" & JK_KR_SHA1(TextBox_Haslo_Logowanie.Text.Trim) & "' where ID = " & Session("Użytkownik_ID"), "WWW")
                    End If

                    Response.Redirect("~/Przeglad.aspx")
                End If
            Else
                Session("_Użytkownik_Zablokowany_Text") = "Użytkownik został zablokowany!"
                Session("_Użytkownik_Zablokowany") = True
                Session("Użytkownik_ID") = 0
                Session("Button_Eksport_OPT") = False
                Session("Button_KNF") = False
                Session("Button_Kontrolny") = False
                Session("Button_Kierownik") = False

                Session("Użytkownik_Typ") = 0
                Session("Użytkownik_Optima") = Nothing
                Session("Użytkownik_Optima_Operator") = -1
                Response.Redirect("~/Wylogowano.aspx")
            End If


        Else
            ' The message echoes the upper-cased login that was searched for.
            Session("_Użytkownik_Zablokowany_Text") = "Brak użytkownika o loginie: " & TextBox_USER_Logowanie.Text.ToUpper
            Session("_Użytkownik_Zablokowany") = True
            Session("Użytkownik_ID") = 0
            Session("Button_KNF") = False
            Session("Button_Kontrolny") = False
            Session("Button_Kierownik") = False
            Session("Użytkownik_Typ") = 0
            Session("Użytkownik_Optima") = Nothing
            Session("Użytkownik_Optima_Operator") = -1
            Response.Redirect("~/Wylogowano.aspx")

        End If

    End Sub

End Class
