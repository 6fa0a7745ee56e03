Imports Xunit

' Sign in, sign out and back, the master page.
Public Class LogowanieTests

    ''' <summary>
    ''' Signs in through a fresh simulated browser in each case and checks where each path lands.
    ''' Success lands on the overview page. A refusal or a sign-out lands on Wylogowano.aspx with
    ''' its reason. An old-style password ends up stored as SHA1.
    ''' </summary>
    <Fact>
    Public Sub Administrator_loguje_sie_i_widzi_przeglad_z_nazwa_i_wersja()
        Dim p As New Przegladarka()
        ' A lower-case login is accepted and shown in upper case.
        p.Zaloguj("admin", "Admin#2026")
        Assert.EndsWith("/Przeglad.aspx", p.Url)
        Assert.Equal("ADMIN", p.Tekst("Label_Zalogowany_Jako"))
        Assert.Matches("^\d+\.\d+\.\d+\.\d+$", p.Tekst("Label_Wersja"))
        Assert.Contains("Button_KNF", p.Html)
    End Sub

    <Theory>
    <InlineData("ADMIN", "zle-haslo", "Błędne hasło użytkownika!")>
    <InlineData("NIKT", "Admin#2026", "Brak użytkownika o loginie: NIKT")>
    <InlineData("ZABLOKOWANY", "Admin#2026", "Użytkownik został zablokowany!")>
    Public Sub Odmowa_konczy_sie_na_Wylogowano_z_powodem_a_przycisk_wraca_do_logowania(login As String, haslo As String, powod As String)
        Dim p As New Przegladarka()
        p.Zaloguj(login, haslo)
        ' Each refusal must end on Wylogowano.aspx with its own message in Label3.
        Assert.EndsWith("/Wylogowano.aspx", p.Url)
        Assert.Equal(powod, p.Tekst("Label3"))
        p.Kliknij("Button_Logowanie")
        Assert.EndsWith("/Logowanie.aspx", p.Url)
    End Sub

    ' Spaces around the password typed at the first sign-in are not part of the SHA1 written.
    <Theory>
    <InlineData("Stare#123")>
    <InlineData(" Stare#123 ")>
    Public Sub Haslo_w_starej_postaci_wpuszcza_i_zostaje_zapisane_jako_SHA1(wpisane As String)
        ' Resets the account to the old-form password before each case, so both theory rows start
        ' from the same state.
        Baza.Tabela("UPDATE JK_Operatorzy SET Haslo = N'975&lxfxV' WHERE Operator = N'KIEROWNIK'")
        Dim p As New Przegladarka()
        p.Zaloguj("kierownik", wpisane)
        Assert.EndsWith("/Przeglad.aspx", p.Url)
        ' Hash of the trimmed password: both typed variants must store exactly this value, and the
        ' second sign-in then goes through the SHA1 path.
        Dim sha1 = BitConverter.ToString(Security.Cryptography.SHA1.Create().ComputeHash(Text.Encoding.UTF8.GetBytes("Stare#123"))).Replace("-", "")
        Assert.Equal(sha1, Baza.Wartosc("SELECT Haslo FROM JK_Operatorzy WHERE Operator = N'KIEROWNIK'"))
        p.Kliknij("Button_WYLOGUJ")
        p.Zaloguj("kierownik", "Stare#123")
        Assert.EndsWith("/Przeglad.aspx", p.Url)
    End Sub

    ' Requests at the same time used to share one connection per database and failed each other.
    <Fact>
    Public Sub Dwaj_uzytkownicy_loguja_sie_naraz()
        ' Forty sign-ins run four at a time and alternate between two accounts; every one must
        ' reach the overview page.
        Dim strony = Enumerable.Range(0, 40).AsParallel().WithDegreeOfParallelism(4).Select(
            Function(i)
                Dim p As New Przegladarka()
                p.Zaloguj(If(i Mod 2 = 0, "ADMIN", "KIEROWNIK"), If(i Mod 2 = 0, "Admin#2026", "Stare#123"))
                Return p.Url
            End Function).ToList()
        Assert.All(strony, Sub(u) Assert.EndsWith("/Przeglad.aspx", u))
    End Sub

    <Fact>
    Public Sub Wyloguj_prowadzi_na_Wylogowano()
        Dim p As New Przegladarka()
        p.Zaloguj("admin", "Admin#2026")
        p.Kliknij("Button_WYLOGUJ")
        Assert.EndsWith("/Wylogowano.aspx", p.Url)
        Assert.Contains("Wylogowano", p.Tekst("Label2"))
    End Sub

End Class
