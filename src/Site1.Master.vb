''' <summary>
''' Acts as the shared page frame. On every load it fills one label from the session and another
''' with the running assembly's version. Each button stores one or more values in the session and
''' then redirects to another page. The redirect URLs carry no query string, so the session keys are
''' the only state passed along.
''' </summary>
Public Class Site1
    Inherits System.Web.UI.MasterPage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' An unset session value leaves the label empty.
        Label_Zalogowany_Jako.Text = Session("Użytkownik_Osoba")

        Label_Wersja.Text = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()

    End Sub

    Protected Sub Button_WYLOGUJ_Click(sender As Object, e As EventArgs) Handles Button_WYLOGUJ.Click

        ' The logout button clears no session values here; the redirect is its only action.
        Response.Redirect("~/Wylogowano.aspx")

    End Sub

    Protected Sub Button_KNF_Click(sender As Object, e As EventArgs) Handles Button_KNF.Click

        ' Flags must be set before Response.Redirect, which ends the request so later lines never
        ' run.
        Session("Button_Cennik") = True
        Session("Button_Zamowienia") = True
        Session("Knf_Load") = True

        Response.Redirect("~/Knf.aspx")

    End Sub

    Protected Sub Button_Profil_Click(sender As Object, e As EventArgs) Handles Button_Profil.Click

        Session("OPE_Szczegoly_Profil_Powrot") = True
        Session("OPE_Szczegoly_Load") = True
        Session("OPE_Szczegoly_Dodaj") = False
        ' Points the details page at the signed-in user's own record.
        Session("OPE_Szczegoly_OSO_ID") = Session("Użytkownik_ID")

        Response.Redirect("~/OPE_Szczegoly.aspx")

    End Sub

    Protected Sub Button_Analizy_Click(sender As Object, e As EventArgs) Handles Button_Analizy.Click

        Session("Analizy1_Load") = True

        Response.Redirect("~/Analizy1.aspx")

    End Sub


    Protected Sub Button_Eksport_OPT_Click(sender As Object, e As EventArgs) Handles Button_Eksport_OPT.Click

        Session("EKSPORT_OPT_Load") = True

        Response.Redirect("~/Eksport_OPT.aspx")

    End Sub

    Protected Sub Button_Premie_Click(sender As Object, e As EventArgs) Handles Button_Premie.Click

        ' The Premie button sets the Analizy2 key, so each key follows the target page's name, not
        ' the button's.
        Session("Analizy2_Load") = True

        Response.Redirect("~/Analizy2.aspx")

    End Sub

End Class
