' An ASP.NET page that draws four per-person column charts from JK_Pe for one year, quarter,
' region and optionally one salon. All filter state lives in Session: each control handler stores
' its new value, sets Analizy1_Load to True and redirects back to this page. Page_Load then
' rebuilds the lists and charts from Session only when that flag is True, and clears it
' afterwards. Missing Session values fall back to the Przeglad_ keys or to fixed defaults. The
' page therefore shows data only when the caller sets Analizy1_Load before navigating here.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting
Imports System.Data

Public Class Analizy1
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing user ID compares equal to 0 in VB, so both cases send the user to the login
        ' page. Response.Redirect(url) ends the response, so nothing below runs for them.
        If Session("Użytkownik_ID") = 0 Or IsNothing(Session("Użytkownik_ID")) Then
            Response.Redirect("Logowanie.aspx")
        End If

        Master.FindControl("Button_KNF").Visible = False

        ' Page_Load runs before control event handlers. On an ordinary postback the flag is False,
        ' so the controls keep their view state until the handler stores the value and redirects.
        If Session("Analizy1_Load") = True Then
            'UZUPELNIENIE WSZYSTKICH DANYCH

            If IsNothing(Session("Analizy1_Dodaj_Rok")) Then Session("Analizy1_Dodaj_Rok") = Session("Przeglad_Rok")
            Me.TextBox_Rok.Text = Session("Analizy1_Dodaj_Rok")

            If IsNothing(Session("Analizy1_Dodaj_Kwartal")) Then Session("Analizy1_Dodaj_Kwartal") = Session("Przeglad_Kwartal")
            ' The stored value is a list index from 0 to 3, which the Select Case below turns into
            ' months.
            Me.DropDownList_Kwartal.SelectedIndex = Session("Analizy1_Dodaj_Kwartal")

            If IsNothing(Session("Analizy1_Dodaj_Data")) Then Session("Analizy1_Dodaj_Data") = Format(Now(), "yyyy-MM-dd")

            ' Region choices are the level-3 nodes of CDN.Centra, ordered by CNT_Kod. Each value
            ' is the node address that salon addresses start with.
            Me.DropDownList_Region.DataSource = Tabela_Select("CNT_Nazwa as [Nazwa], CNT_AdresWezla ", "CDN.Centra", "CNT_Poziom = 3", "CNT_Kod", "FIRMA")
            Me.DropDownList_Region.DataTextField = "nazwa"
            Me.DropDownList_Region.DataValueField = "CNT_AdresWezla"
            Me.DropDownList_Region.DataBind()

            If IsNothing(Session("Analizy1_Region")) Then Session("Analizy1_Region") = Session("Przeglad_Region")
            ' A ListControl throws when SelectedValue is set to a value that is not among its
            ' items, so the stored region must be one of the bound level-3 addresses.
            Me.DropDownList_Region.SelectedValue = Session("Analizy1_Region")

            ' Only users with the KNF or Kontrolny flag may pick the whole-region view, and only a
            ' Kierownik may change the region. Everyone else is forced onto the salon view.
            If Session("Button_KNF") Or Session("Button_Kontrolny") Then
                Me.RadioButton1.Enabled = True
                Me.DropDownList_Region.Enabled = Session("Button_Kierownik")

                If IsNothing(Session("Analizy1_Checked_Region")) Then Session("Analizy1_Checked_Region") = True

                If Session("Analizy1_Checked_Region") Then
                    Me.RadioButton1.Checked = True
                    Me.RadioButton2.Checked = False
                Else
                    Me.RadioButton1.Checked = False
                    Me.RadioButton2.Checked = True
                End If
            Else
                Me.RadioButton1.Enabled = False
                Me.RadioButton1.Checked = False
                Me.RadioButton2.Checked = True
                Me.DropDownList_Region.Enabled = False
            End If

            Me.DropDownList_Salon.DataTextField = "nazwa"
            Me.DropDownList_Salon.DataValueField = "CNT_AdresWezla"

            Dim L_i As ListItem
            Dim Region_Salon As DataTable

            'Dodanie elementu "Wszystkie salony"
            L_i = New ListItem
            L_i.Text = "Wszystkie salony"
            ' The value is the region address itself. Because the filters use LIKE with a trailing
            ' %, this item matches every salon under the region.
            L_i.Value = Session("Analizy1_Region")
            Me.DropDownList_Salon.Items.Add(L_i)

            'Wyszukanie salonów na podstawie regionu
            Region_Salon = Tabela_Select("CNT_Nazwa as [Nazwa], CNT_AdresWezla ", "CDN.Centra", "CNT_AdresWezla like '" & Tekst_SQL(Session("Analizy1_Region")) & "%' and CNT_Poziom = 4", "CNT_Kod", "FIRMA")
            ' Salons are level-4 nodes whose address starts with the region address. They are
            ' appended after the "Wszystkie salony" item.
            For Each D_R_S As DataRow In Region_Salon.Rows
                L_i = New ListItem
                L_i.Text = D_R_S.Item("Nazwa")
                L_i.Value = D_R_S.Item("CNT_AdresWezla")
                Me.DropDownList_Salon.Items.Add(L_i)
            Next

            ' When nothing is stored, SelectedValue returns the first item, so the default salon
            ' is the whole region.
            If IsNothing(Session("Analizy1_Salon")) Then Session("Analizy1_Salon") = Me.DropDownList_Salon.SelectedValue
            Me.DropDownList_Salon.SelectedValue = Session("Analizy1_Salon")

            'Ustawienie kwartału
            Dim Kwartal As String
            Kwartal = ""
            ' Maps the quarter index to a month list for SQL IN. For example, index 2 gives "7, 8,
            ' 9". Any other value leaves the list empty, so the condition becomes month(Pe_Data)
            ' in ().
            Select Case Session("Analizy1_Dodaj_Kwartal")
                Case 0
                    Kwartal = "1, 2, 3"
                Case 1
                    Kwartal = "4, 5, 6"
                Case 2
                    Kwartal = "7, 8, 9"
                Case 3
                    Kwartal = "10, 11, 12"
            End Select

            If IsNothing(Session("Analizy1_Checked_Nazwisko")) Then Session("Analizy1_Checked_Nazwisko") = False
            Me.CheckBox1.Checked = Session("Analizy1_Checked_Nazwisko")

            Dim SQL_Nazwisko As String
            SQL_Nazwisko = " PRI_Kod "
            ' With names on, each bar label joins the bracketed PRI_Kod, the trimmed surname and
            ' the first name. Otherwise the label is just PRI_Kod.
            If Session("Analizy1_Checked_Nazwisko") Then SQL_Nazwisko = " '[' + PRI_Kod + '] ' + RTRIM(PRI_Nazwisko) + ' ' + RTRIM(PRI_Imie1) "

            Dim Rok As Integer
            ' A year that does not parse leaves Rok at 0, so year(PE_Data) = 0 matches no rows and
            ' the charts come out empty.
            Integer.TryParse(CStr(Session("Analizy1_Dodaj_Rok")), Rok)

            ' Sums Pe_Wartosc per person for Pe_Typ 1, largest first. The label comes from a
            ' correlated subquery on Pracidx in the company database named in settings. The salon
            ' condition is added only in salon view. GROUP BY is appended to the condition text.
            ' IIf(False, …) always yields the month IN list.
            Me.Chart1.DataSource = Tabela_Select("SUM(Pe_Wartosc) AS Pe_Wartosc, (SELECT     TOP (1) " & SQL_Nazwisko & " AS Expr1 FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx WHERE      (PRI_PraId = JK_Pe.Pe_Osoba)) AS Pe_Osoba",
                                             "JK_Pe",
                                             IIf(Session("Analizy1_Checked_Region") = False, "JK_Pe.Pe_Salon like '" & Tekst_SQL(Session("Analizy1_Salon")) & "%' and ", "") & " Pe_Region like '" & Tekst_SQL(Session("Analizy1_Region")) & "%' and (Pe_Typ = 1) and (year(PE_Data) = " & Rok & ") and (" & IIf(False, "month(Pe_Data) = ", "month(Pe_Data) in (" & Kwartal & "))") & " GROUP BY Pe_Osoba",
                                             "SUM(Pe_Wartosc)  DESC",
                                             "WWW")
            Me.Chart1.Series("Series1").ChartType = DataVisualization.Charting.SeriesChartType.Column
            Me.Chart1.Series("Series1")("DrawingStyle") = "Emboss"
            Me.Chart1.Series("Series1").XValueMember = "Pe_Osoba"
            ' A PointWidth of 0.5 makes each column half as wide as its category slot.
            Me.Chart1.Series("Series1")("PointWidth") = "0.5"
            Me.Chart1.Series("Series1").YValueMembers = "Pe_Wartosc"
            Me.Chart1.Series("Series1").IsValueShownAsLabel = False
            Me.Chart1.DataBind()

            ' Same filter as Chart1, but it counts each person's rows. COUNT on a column skips
            ' NULLs, so rows without a Pe_Powod are not counted.
            Me.Chart2.DataSource = Tabela_Select("COUNT(JK_Pe.Pe_Powod) AS Pe_Powod, (SELECT     TOP (1) " & SQL_Nazwisko & " AS Expr1 FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx WHERE      (PRI_PraId = JK_Pe.Pe_Osoba)) AS Pe_Osoba",
                                             "JK_Pe",
                                             IIf(Session("Analizy1_Checked_Region") = False, "JK_Pe.Pe_Salon like '" & Tekst_SQL(Session("Analizy1_Salon")) & "%' and ", "") & " Pe_Region like '" & Tekst_SQL(Session("Analizy1_Region")) & "%' and (Pe_Typ = 1) and (year(PE_Data) = " & Rok & ") and (" & IIf(False, "month(Pe_Data) = ", "month(Pe_Data) in (" & Kwartal & "))") & " GROUP BY Pe_Osoba",
                                             "COUNT(JK_Pe.Pe_Powod) DESC",
                                             "WWW")
            Me.Chart2.Series("Series1").ChartType = DataVisualization.Charting.SeriesChartType.Column
            Me.Chart2.Series("Series1")("DrawingStyle") = "Emboss"
            Me.Chart2.Series("Series1").XValueMember = "Pe_Osoba"
            Me.Chart2.Series("Series1")("PointWidth") = "0.5"
            Me.Chart2.Series("Series1").YValueMembers = "Pe_Powod"
            Me.Chart2.Series("Series1").IsValueShownAsLabel = False
            Me.Chart2.DataBind()

            ' Mirrors Chart1 for Pe_Typ 2. The red colour below sets the type-2 charts apart.
            Me.Chart3.DataSource = Tabela_Select("SUM(Pe_Wartosc) AS Pe_Wartosc, (SELECT     TOP (1) " & SQL_Nazwisko & " AS Expr1 FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx WHERE      (PRI_PraId = JK_Pe.Pe_Osoba)) AS Pe_Osoba",
                                             "JK_Pe",
                                             IIf(Session("Analizy1_Checked_Region") = False, "JK_Pe.Pe_Salon like '" & Tekst_SQL(Session("Analizy1_Salon")) & "%' and ", "") & " Pe_Region like '" & Tekst_SQL(Session("Analizy1_Region")) & "%' and (Pe_Typ = 2) and (year(PE_Data) = " & Rok & ") and (" & IIf(False, "month(Pe_Data) = ", "month(Pe_Data) in (" & Kwartal & "))") & " GROUP BY Pe_Osoba",
                                             "SUM(Pe_Wartosc)  DESC",
                                             "WWW")
            Me.Chart3.Series("Series1").ChartType = DataVisualization.Charting.SeriesChartType.Column
            Me.Chart3.Series("Series1")("DrawingStyle") = "Emboss"
            Me.Chart3.Series("Series1").XValueMember = "Pe_Osoba"
            Me.Chart3.Series("Series1")("PointWidth") = "0.5"
            Me.Chart3.Series("Series1").YValueMembers = "Pe_Wartosc"
            Me.Chart3.Series("Series1").IsValueShownAsLabel = False
            Me.Chart3.Series("Series1").Color = Drawing.Color.Red
            Me.Chart3.DataBind()

            ' Mirrors Chart2 for Pe_Typ 2: the count per person, in red.
            Me.Chart4.DataSource = Tabela_Select("COUNT(JK_Pe.Pe_Powod) AS Pe_Powod, (SELECT     TOP (1) " & SQL_Nazwisko & " AS Expr1 FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Pracidx WHERE      (PRI_PraId = JK_Pe.Pe_Osoba)) AS Pe_Osoba",
                                             "JK_Pe",
                                             IIf(Session("Analizy1_Checked_Region") = False, "JK_Pe.Pe_Salon like '" & Tekst_SQL(Session("Analizy1_Salon")) & "%' and ", "") & " Pe_Region like '" & Tekst_SQL(Session("Analizy1_Region")) & "%' and (Pe_Typ = 2) and (year(PE_Data) = " & Rok & ") and (" & IIf(False, "month(Pe_Data) = ", "month(Pe_Data) in (" & Kwartal & "))") & " GROUP BY Pe_Osoba",
                                             "COUNT(JK_Pe.Pe_Powod) DESC",
                                             "WWW")
            Me.Chart4.Series("Series1").ChartType = DataVisualization.Charting.SeriesChartType.Column
            Me.Chart4.Series("Series1")("DrawingStyle") = "Emboss"
            Me.Chart4.Series("Series1").XValueMember = "Pe_Osoba"
            Me.Chart4.Series("Series1")("PointWidth") = "0.5"
            Me.Chart4.Series("Series1").YValueMembers = "Pe_Powod"
            Me.Chart4.Series("Series1").IsValueShownAsLabel = False
            Me.Chart4.Series("Series1").Color = Drawing.Color.Red
            Me.Chart4.DataBind()

            'Ustawienie wielkości wykresów
            If IsNothing(Session("Analizy1_Duze_Wykresy")) Then Session("Analizy1_Duze_Wykresy") = False
            Me.CheckBox2.Checked = Session("Analizy1_Duze_Wykresy")
            ' Large charts are 1500 pixels wide and normal ones 500. The same width goes to all
            ' four.
            If Session("Analizy1_Duze_Wykresy") Then
                Me.Chart1.Width = 1500
                Me.Chart2.Width = 1500
                Me.Chart3.Width = 1500
                Me.Chart4.Width = 1500
            Else
                Me.Chart1.Width = 500
                Me.Chart2.Width = 500
                Me.Chart3.Width = 500
                Me.Chart4.Width = 500
            End If


            ' Clearing the flag means later postbacks skip the queries until a handler sets it
            ' again.
            Session("Analizy1_Load") = False
        End If

        Me.Button_Odswiez.Focus()
    End Sub

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal. Convert.ToString
    ''' turns Nothing into an empty string, so a LIKE 'x%' pattern built from a missing value
    ''' reduces to '%'.
    ''' </summary>
    Private Shared Function Tekst_SQL(ByVal Wartosc As Object) As String
        Return Convert.ToString(Wartosc).Replace("'", "''")
    End Function

    Protected Sub Button_Powrot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Powrot.Click
        ' Leaving clears the edit flag and sets Przeglad_Load, so the overview page rebuilds
        ' itself on arrival.
        Session("Analizy1_Edycja") = False

        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    Protected Sub DropDownList_Region_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownList_Region.SelectedIndexChanged
        ' Every handler follows the same pattern: store the value in Session, raise the load flag,
        ' then redirect so Page_Load rebuilds from Session.
        Session("Analizy1_Region") = Me.DropDownList_Region.SelectedValue
        ' The salon of the old region is dropped, so the rebuild picks "Wszystkie salony" again.
        Session("Analizy1_Salon") = Nothing

        Session("Analizy1_Load") = True
        Response.Redirect("~/Analizy1.aspx")
    End Sub

    Protected Sub DropDownList_Salon_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownList_Salon.SelectedIndexChanged
        ' The value may be the region address, when "Wszystkie salony" is chosen, or a single
        ' salon address.
        Session("Analizy1_Salon") = Me.DropDownList_Salon.SelectedValue

        Session("Analizy1_Load") = True
        Response.Redirect("~/Analizy1.aspx")
    End Sub

    Protected Sub DropDownList_Kwartal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownList_Kwartal.SelectedIndexChanged
        ' Stores the index rather than the text, because Page_Load restores the selection with
        ' SelectedIndex and maps the index to months.
        Session("Analizy1_Dodaj_Kwartal") = Me.DropDownList_Kwartal.SelectedIndex

        Session("Analizy1_Load") = True
        Response.Redirect("~/Analizy1.aspx")
    End Sub

    Protected Sub TextBox_Rok_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox_Rok.TextChanged
        ' The raw text is stored and only parsed in Page_Load, so invalid input persists until it
        ' is changed.
        Session("Analizy1_Dodaj_Rok") = Me.TextBox_Rok.Text

        Session("Analizy1_Load") = True
        Response.Redirect("~/Analizy1.aspx")
    End Sub

    Protected Sub RadioButton1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        ' Both buttons in the group raise CheckedChanged when the choice flips. The Checked test
        ' lets only the newly selected one act, and its redirect ends the request.
        If Me.RadioButton1.Checked = True Then
            Session("Analizy1_Checked_Region") = True
            Session("Analizy1_Load") = True
            Response.Redirect("~/Analizy1.aspx")
        End If
    End Sub

    Protected Sub RadioButton2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        ' The salon view sets the region flag to False, which makes the chart queries add the
        ' salon condition.
        If Me.RadioButton2.Checked = True Then
            Session("Analizy1_Checked_Region") = False
            Session("Analizy1_Load") = True
            Response.Redirect("~/Analizy1.aspx")
        End If
    End Sub

    Protected Sub Button_Odswiez_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Odswiez.Click
        ' Requeries with the unchanged Session values.
        Session("Analizy1_Load") = True
        Response.Redirect("~/Analizy1.aspx")
    End Sub

    Protected Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Switches bar labels between the code alone and the code with the person's name.
        Session("Analizy1_Checked_Nazwisko") = Me.CheckBox1.Checked
        Session("Analizy1_Load") = True
        Response.Redirect("~/Analizy1.aspx")
    End Sub

    Protected Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        ' Switches all four charts between the 1500 and 500 pixel widths.
        Session("Analizy1_Duze_Wykresy") = Me.CheckBox2.Checked
        Session("Analizy1_Load") = True
        Response.Redirect("~/Analizy1.aspx")
    End Sub
End Class
