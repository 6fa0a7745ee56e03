Option Strict Off
Option Explicit On

Partial Public Class Site1

    '''<summary>
    '''Kontrolka Head1.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''Kontrolka head.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents head As Global.System.Web.UI.WebControls.ContentPlaceHolder

    '''<summary>
    '''Kontrolka form1.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Kontrolka Image_Logo.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Image_Logo As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Kontrolka Label_Zalogowany_Jako.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Label_Zalogowany_Jako As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Kontrolka Button_WYLOGUJ.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Button_WYLOGUJ As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Kontrolka Button_KNF.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Button_KNF As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Kontrolka Button_Profil.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Button_Profil As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Kontrolka Button_Analizy.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Button_Analizy As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Kontrolka Button_Eksport_OPT.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Button_Eksport_OPT As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Kontrolka Button_Premie.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Button_Premie As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Kontrolka Label_Sciezka5.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Label_Sciezka5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Kontrolka Label_Demo.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Label_Demo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Kontrolka ContentPlaceHolder1.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents ContentPlaceHolder1 As Global.System.Web.UI.WebControls.ContentPlaceHolder

    '''<summary>
    '''Kontrolka HyperLink1.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents HyperLink1 As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Kontrolka Label_Wersja.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta do pliku z kodem głównym.
    '''</remarks>
    Protected WithEvents Label_Wersja As Global.System.Web.UI.WebControls.Label
End Class
