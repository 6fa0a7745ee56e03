Partial Public Class Przeglad

    '''<summary>
    '''TextBox_Rok control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Rok As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DropDownList_Kwartal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_Kwartal As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Panel_Region control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_Region As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''DropDownList_Region control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_Region As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Panel_Zestawienie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_Zestawienie As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''CheckBox_Pokaz_Zbiorcze control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Pokaz_Zbiorcze As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Panel_Zbiorcze control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_Zbiorcze As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label_Z_Potracenia control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label_Z_Potracenia As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Button_Odswiez_Zasilenie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Odswiez_Zasilenie As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CheckBox1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox1 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''GridView_Zasilenie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridView_Zasilenie As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''Panel_Zbiorcze_Zasilenie_Przyciski control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_Zbiorcze_Zasilenie_Przyciski As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Button_Dodaj_Bazowa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Dodaj_Bazowa As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TextBox_Kwota_Zasilenia control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Kwota_Zasilenia As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button_Dodaj_Dodatkowa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Dodaj_Dodatkowa As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Button_Zapisz_Zasilenie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Zapisz_Zasilenie As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Panel_Zbiorcze_Zasilenie_Przyciski1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_Zbiorcze_Zasilenie_Przyciski1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''TextBox_Kwota_Zasilenia1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Kwota_Zasilenia1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button_Dodaj_Dodatkowa1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Dodaj_Dodatkowa1 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CheckBox_Pokaz_PPr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Pokaz_PPr As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Panel_PPr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_PPr As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''CheckBox_Wszystkie_Osoby_PPr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Wszystkie_Osoby_PPr As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DropDownList_Osoba_PPr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_Osoba_PPr As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CheckBox_Pokaz_Opis_PPr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Pokaz_Opis_PPr As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Button_Dodaj_PPr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Dodaj_PPr As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''GridView_PPr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridView_PPr As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''CheckBox_Pokaz_PPo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Pokaz_PPo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Panel_PPo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_PPo As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''CheckBox_Wszystkie_Osoby_PPo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Wszystkie_Osoby_PPo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DropDownList_Osoba_PPo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_Osoba_PPo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CheckBox_Pokaz_Opis_PPo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Pokaz_Opis_PPo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Button_Dodaj_PPo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Dodaj_PPo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''GridView_PPo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridView_PPo As Global.System.Web.UI.WebControls.GridView
End Class
