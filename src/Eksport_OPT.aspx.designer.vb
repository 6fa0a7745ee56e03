Option Strict On
Option Explicit On


Partial Public Class Eksport_OPT

    '''<summary>
    '''Button_Powrot control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Powrot As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Label2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''CheckBox_Pokaz_Blokowanie_Okresow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Pokaz_Blokowanie_Okresow As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Panel_Pokaz_Blokowanie_Okresow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_Pokaz_Blokowanie_Okresow As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''RadioButtonList_PPo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RadioButtonList_PPo As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''GridView_Blokowanie_PPo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridView_Blokowanie_PPo As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''Button_Blokowanie_PPo_Zablokuj_Wszystkie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Blokowanie_PPo_Zablokuj_Wszystkie As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''RadioButtonList_PPr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RadioButtonList_PPr As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''GridView_Blokowanie_PPr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridView_Blokowanie_PPr As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''Button_Blokowanie_PPr_Zablokuj_Wszystkie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Blokowanie_PPr_Zablokuj_Wszystkie As Global.System.Web.UI.WebControls.Button
End Class
