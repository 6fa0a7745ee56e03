Imports System.Text.RegularExpressions
Imports Xunit

' Own profile and the users of the administration (OPE_Szczegoly.aspx from Knf.aspx); each test makes its own user.
Public Class OPE_SzczegolyTests

    ''' <summary>
    ''' Covers the user detail page, reached two ways: through the profile button for the signed-in
    ''' user, or through the Knf.aspx user grid as ADMIN. Users are created through the page itself
    ''' by Dodaj, with unique logins from NowyLogin. Each test retires its user at the end by
    ''' setting Param_1 = 1. Grid rows are read with the KnfTests helpers, and saving on this page
    ''' returns to the page that opened it.
    ''' </summary>
    <Fact>
    Public Sub Profil_otwiera_dane_zalogowanego_uzytkownika()
        Dim p As New Przegladarka()
        p.Zaloguj("ADMIN", "Admin#2026")
        p.Kliknij("Button_Profil")
        Assert.EndsWith("/OPE_Szczegoly.aspx", p.Url)
        Assert.Equal("ADMIN", p.Tekst("Label1"))
        Assert.Contains("value=""ADMIN""", p.Html)
        ' The employee list must have the signed-in user's employee selected (value 1), and the
        ' type radio list must show Administrator checked.
        Assert.Matches("<option selected=""selected"" value=""1"">\[P001\] Nowak Anna", p.Html)
        Assert.Matches("value=""Administrator"" checked=""checked""", p.Html)
        p.Kliknij("Button_Powrot")
        Assert.EndsWith("/Przeglad.aspx", p.Url)
    End Sub

    <Fact>
    Public Sub Wlasne_haslo_wbrew_zasadom_odrzucone_a_dobre_zapisane_i_loguje()
        Dim login = NowyLogin()
        Dodaj(Admin(), login, "Start#2035", "9")
        Dim p As New Przegladarka()
        p.Zaloguj(login, "Start#2035")
        Assert.EndsWith("/Przeglad.aspx", p.Url)
        p.Kliknij("Button_Profil")
        Assert.Equal(login, p.Tekst("Label1"))
        ' Each bad password breaks one rule: seven characters only, no upper case, no lower case,
        ' no digit, or no special character. Each stays on the page and shows the same message.
        For Each zle In {"Krot#1a", "bezwielkich#1", "BEZMALYCH#1", "BezCyfr#ab", "BezZnaku12"}
            p.Kliknij("Button_Zapisz", "TextBox_Haslo", zle)
            Assert.EndsWith("/OPE_Szczegoly.aspx", p.Url)
            Assert.StartsWith("Hasło musi mieć co najmniej 8 znaków", p.Tekst("CustomValidator4"))
        Next
        ' A password meeting all five rules saves and returns to the overview page.
        p.Kliknij("Button_Zapisz", "TextBox_Haslo", "Nowe#2035x")
        Assert.EndsWith("/Przeglad.aspx", p.Url)
        p.Kliknij("Button_WYLOGUJ")
        Dim q As New Przegladarka()
        q.Zaloguj(login, "Start#2035")
        ' A fresh browser shows that the old password is now refused and the new one works.
        Assert.EndsWith("/Wylogowano.aspx", q.Url)
        q.Zaloguj(login, "Nowe#2035x")
        Assert.EndsWith("/Przeglad.aspx", q.Url)
        Baza.Tabela("UPDATE JK_Operatorzy SET Param_1 = 1 WHERE Operator = N'" & login & "'")
    End Sub

    <Fact>
    Public Sub Uzytkownik_dodany_zajety_login_odrzucony_edytowany_i_skasowany()
        Dim login = NowyLogin()
        Dim p = Admin()
        p.Kliknij("Button_Dodaj_OPE")
        ' "admin" clashes with the existing ADMIN even though the case differs. ListBox1 "7" picks
        ' the employee by its ID.
        p.Kliknij("Button_Zapisz", "TextBox_Login", "admin", "TextBox_Haslo", "Start#2035", "ListBox1", "7")
        Assert.Equal("Taki login już istnieje!", p.Tekst("CustomValidator1"))
        p.Kliknij("Button_Zapisz", "TextBox_Login", login, "TextBox_Haslo", "Start#2035", "ListBox1", "7")
        ' The valid save lands back on Knf.aspx.
        Assert.EndsWith("/Knf.aspx", p.Url)
        ' The type left as shown (Oceniany) is the one saved.
        p.Zdarzenie("RadioButtonList1", "", "RadioButtonList1", "Oceniany")
        Assert.Contains(KnfTests.Wiersze(p, "GridView1"), Function(w) w.Contains(login) AndAlso w.Contains("[P007] Szymański Tomasz"))

        ' The E$ command on the user grid opens the detail page for that user.
        p.Zdarzenie("ctl00$ContentPlaceHolder1$GridView1", "E$" & KnfTests.Wiersz(p, "GridView1", login))
        Assert.Equal(login, p.Tekst("Label1"))
        ' A login that another user has is refused on editing too.
        p.Kliknij("Button_Zapisz", "TextBox_Login", "admin")
        Assert.Equal("Taki login już istnieje!", p.Tekst("CustomValidator1"))
        Assert.NotNull(Baza.Wartosc("SELECT ID FROM JK_Operatorzy WHERE Operator = N'" & login & "'"))
        p.Zdarzenie("RadioButtonList1", "", "RadioButtonList1", "Kontrolny")
        ' Saves the Kontrolny type chosen just before, with employee 8. The list switch afterwards
        ' is needed to see the user in the Kontrolny grid.
        p.Kliknij("Button_Zapisz", "TextBox_Login", login, "ListBox1", "8")
        p.Zdarzenie("RadioButtonList1", "", "RadioButtonList1", "Kontrolny")
        Assert.Contains(KnfTests.Wiersze(p, "GridView1"), Function(w) w.Contains(login) AndAlso w.Contains("[P008] Woźniak Katarzyna"))

        ' U$ opens the page in delete mode (Label24 says KASOWANIE). Saving then hides the user,
        ' and the row keeps Param_1 true.
        p.Zdarzenie("ctl00$ContentPlaceHolder1$GridView1", "U$" & KnfTests.Wiersz(p, "GridView1", login))
        Assert.Contains("KASOWANIE", p.Tekst("Label24"))
        p.Kliknij("Button_Zapisz")
        Assert.EndsWith("/Knf.aspx", p.Url)
        Assert.Equal(-1, KnfTests.Wiersz(p, "GridView1", login))
        Assert.True(CBool(Baza.Wartosc("SELECT Param_1 FROM JK_Operatorzy WHERE Operator = N'" & login & "'")))
    End Sub

    <Fact>
    Public Sub Nowy_uzytkownik_wymaga_pracownika_i_hasla()
        Dim login = NowyLogin()
        Dim p = Admin()
        p.Kliknij("Button_Dodaj_OPE")
        ' Nothing leaves the list without a selection, which triggers the employee validator.
        p.Kliknij("Button_Zapisz", "TextBox_Login", login, "TextBox_Haslo", "Start#2035", "ListBox1", Nothing)
        Assert.Equal("Wybierz pracownika!", p.Tekst("CustomValidator2"))
        ' An empty password triggers its own validator. Neither attempt may insert a row.
        p.Kliknij("Button_Zapisz", "TextBox_Login", login, "TextBox_Haslo", "", "ListBox1", "7")
        Assert.Equal("Podaj hasło!", p.Tekst("CustomValidator3"))
        Assert.Null(Baza.Wartosc("SELECT ID FROM JK_Operatorzy WHERE Operator = N'" & login & "'"))
    End Sub

    ' A manager's subordinates are those of the shops of his employee (ParamT_8), not of his operator ID.
    <Fact>
    Public Sub Profil_kierownika_pokazuje_pracownikow_jego_salonow()
        Dim login = NowyLogin()
        Dodaj(Admin(), login, "Start#2035", "2")
        Dim p As New Przegladarka()
        p.Zaloguj(login, "Start#2035")
        p.Kliknij("Button_Profil")
        Dim podwladni = KnfTests.Wiersze(p, "GridView2").Skip(1).Select(Function(w) w(0)).ToList()
        ' Employee 2's shops hold exactly these seven employee codes, compared after sorting so
        ' that grid order does not matter.
        Assert.Equal({"P003", "P004", "P005", "P006", "P007", "P008", "P009"}, podwladni.OrderBy(Function(k) k))
        Baza.Tabela("UPDATE JK_Operatorzy SET Param_1 = 1 WHERE Operator = N'" & login & "'")
    End Sub

    Private Shared Function NowyLogin() As String
        ' "T35_" plus eight upper-case hex digits of a GUID.
        Return "T35_" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
    End Function

    ' ADMIN on Knf.aspx with the users' panel open.
    Private Shared Function Admin() As Przegladarka
        Dim p As New Przegladarka()
        p.Zaloguj("ADMIN", "Admin#2026")
        p.Kliknij("Button_KNF")
        p.Zdarzenie("CheckBox_Pokaz_Userow", "", "CheckBox_Pokaz_Userow", "on")
        Return p
    End Function

    ' Adds a user of type Oceniający for the employee PRI_PraId pracownik and returns the browser back on Knf.aspx.
    Private Shared Function Dodaj(p As Przegladarka, login As String, haslo As String, pracownik As String) As Przegladarka
        p.Kliknij("Button_Dodaj_OPE")
        p.Zdarzenie("RadioButtonList1", "", "RadioButtonList1", "Oceniający")
        ' The type is set to Oceniający before saving. The Knf.aspx check confirms the save passed
        ' validation.
        p.Kliknij("Button_Zapisz", "TextBox_Login", login, "TextBox_Haslo", haslo, "ListBox1", pracownik)
        Assert.EndsWith("/Knf.aspx", p.Url)
        Return p
    End Function

End Class
