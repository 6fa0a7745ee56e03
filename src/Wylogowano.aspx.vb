Imports System.Web.UI.WebControls

Public Class Wylogowano
    Inherits System.Web.UI.Page

    Public Sub New()
      GenerujDokumenty._GarlaTo_WS_Optima = Me
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      Session.Item("USER_ID") = 0

      Label3.Text = Session("_Użytkownik_Zablokowany_Text")
      Label3.Visible = Session("_Użytkownik_Zablokowany")
      Label2.Visible = Not Session("_Użytkownik_Zablokowany")

      '' PRZESZUKUJEMY WSZYSTKIE ELEMENTY KONTROLUJĄCE NA STRONIE GŁOWNEJ
      ' The master page must hold these three controls; otherwise FindControl returns Nothing and
      ' setting Visible throws.
      Me.Master.FindControl("Label_Zalogowany_Jako").Visible = False

      Me.Master.FindControl("Button_WYLOGUJ").Visible = False

      Me.Master.FindControl("Button_KNF").Visible = False

      ' Clear only after the blocked-account values are read above; clearing earlier would leave
      ' Label3 without its text and flag.
      Session.Clear()


      Button_Logowanie.Focus()
    End Sub

    Protected Sub Button_Logowanie_Click(sender As Object, e As EventArgs) Handles Button_Logowanie.Click
      Response.Redirect("Logowanie.aspx")
    End Sub

End Class
