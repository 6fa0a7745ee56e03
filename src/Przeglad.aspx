<%@ Page Title="Przegląd" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Przeglad.aspx.vb" Inherits="JK_WWW_Pulpit_Premiowy.Przeglad" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h3>Przegląd</h3>
    <table>
        <tr>
            <td>Rok:</td>
            <td><asp:TextBox ID="TextBox_Rok" runat="server" AutoPostBack="True" Width="60px"></asp:TextBox></td>
            <td>Kwartał:</td>
            <td><asp:DropDownList ID="DropDownList_Kwartal" runat="server" AutoPostBack="True">
                    <asp:ListItem Value="1">I kwartał</asp:ListItem>
                    <asp:ListItem Value="2">II kwartał</asp:ListItem>
                    <asp:ListItem Value="3">III kwartał</asp:ListItem>
                    <asp:ListItem Value="4">IV kwartał</asp:ListItem>
                </asp:DropDownList></td>
            <td><asp:Panel ID="Panel_Region" runat="server">
                    Region: <asp:DropDownList ID="DropDownList_Region" runat="server" AutoPostBack="True"></asp:DropDownList>
                </asp:Panel></td>
        </tr>
    </table>

    <asp:Panel ID="Panel_Zestawienie" runat="server">
        <hr />
        <asp:CheckBox ID="CheckBox_Pokaz_Zbiorcze" runat="server" AutoPostBack="True" Text="Pokaż zbiorcze (zasilenia salonów)" />
        <asp:Panel ID="Panel_Zbiorcze" runat="server">
            <table>
                <tr><td>Liczba salonów w regionie:</td><td style="text-align: right;"><asp:Label ID="Label1" runat="server"></asp:Label></td></tr>
                <tr><td>Zasilenie bazowe:</td><td style="text-align: right;"><asp:Label ID="Label2" runat="server"></asp:Label></td></tr>
                <tr><td>Zasilenie niestandardowe:</td><td style="text-align: right;"><asp:Label ID="Label6" runat="server"></asp:Label></td></tr>
                <tr><td>Z potrąceń:</td><td style="text-align: right;"><asp:Label ID="Label_Z_Potracenia" runat="server"></asp:Label></td></tr>
                <tr><td>Pozostałe:</td><td style="text-align: right;"><asp:Label ID="Label4" runat="server"></asp:Label></td></tr>
                <tr><td><b>Środki do dyspozycji:</b></td><td style="text-align: right;"><asp:Label ID="Label5" runat="server" Font-Bold="True"></asp:Label></td></tr>
            </table>
            <asp:Button ID="Button_Odswiez_Zasilenie" runat="server" Text="Odśwież" CausesValidation="False" />
            <asp:CheckBox ID="CheckBox1" runat="server" AutoPostBack="True" Text="Zbiorczo za kwartał" />
            <asp:GridView ID="GridView_Zasilenie" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowSorting="True" CellPadding="3">
                <Columns>
                    <asp:TemplateField>
                        <HeaderTemplate>
                            <asp:Button ID="Button_Check_ALL" runat="server" CommandName="Check_ALL" Text="Zaznacz" CausesValidation="False" />
                        </HeaderTemplate>
                        <ItemTemplate>
                            <asp:CheckBox ID="CheckBox_Zaznaczenie" runat="server" />
                        </ItemTemplate>
                    </asp:TemplateField>
                    <asp:BoundField DataField="Salon" HeaderText="Salon" SortExpression="Salon" />
                    <asp:BoundField DataField="Rok" HeaderText="Rok/miesiąc" SortExpression="Rok" />
                    <asp:TemplateField HeaderText="Zasilenie bazowe" SortExpression="Zs_Bazowa">
                        <ItemTemplate>
                            <asp:TextBox ID="TextBox_Zasilenie_Bazowe" runat="server" Width="80px"></asp:TextBox>
                        </ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Zasilenie niestandardowe" SortExpression="Zs_Niestandardowe">
                        <ItemTemplate>
                            <asp:TextBox ID="TextBox_Zasilenie_Niestandardowe" runat="server" Width="80px"></asp:TextBox>
                        </ItemTemplate>
                    </asp:TemplateField>
                    <asp:BoundField DataField="Pe_Wartosc" HeaderText="Potrącenia" SortExpression="Pe_Wartosc" />
                    <asp:BoundField DataField="Zs_Bazowa" HeaderText="Zs_Bazowa" />
                    <asp:BoundField DataField="Zs_Niestandardowe" HeaderText="Zs_Niestandardowe" />
                    <asp:BoundField DataField="ID" HeaderText="ID" />
                </Columns>
            </asp:GridView>
            <asp:Panel ID="Panel_Zbiorcze_Zasilenie_Przyciski" runat="server">
                Kwota: <asp:TextBox ID="TextBox_Kwota_Zasilenia" runat="server" Width="80px"></asp:TextBox>
                <asp:Button ID="Button_Dodaj_Bazowa" runat="server" Text="Ustaw bazowe zaznaczonym" CausesValidation="False" />
                <asp:Button ID="Button_Dodaj_Dodatkowa" runat="server" Text="Ustaw niestandardowe zaznaczonym" CausesValidation="False" />
                <asp:Button ID="Button_Zapisz_Zasilenie" runat="server" Text="Zapisz zasilenia" CausesValidation="False" />
            </asp:Panel>
            <asp:Panel ID="Panel_Zbiorcze_Zasilenie_Przyciski1" runat="server">
                Kwota: <asp:TextBox ID="TextBox_Kwota_Zasilenia1" runat="server" Width="80px"></asp:TextBox>
                <asp:Button ID="Button_Dodaj_Dodatkowa1" runat="server" Text="Ustaw niestandardowe dla regionu i kwartału" CausesValidation="False" />
            </asp:Panel>
        </asp:Panel>
    </asp:Panel>

    <hr />
    <asp:CheckBox ID="CheckBox_Pokaz_PPr" runat="server" AutoPostBack="True" Text="Pokaż powody premiowe" Font-Bold="True" />
    <asp:Panel ID="Panel_PPr" runat="server">
        <asp:CheckBox ID="CheckBox_Wszystkie_Osoby_PPr" runat="server" AutoPostBack="True" Text="Wszystkie osoby" />
        <asp:DropDownList ID="DropDownList_Osoba_PPr" runat="server" AutoPostBack="True"></asp:DropDownList>
        <asp:CheckBox ID="CheckBox_Pokaz_Opis_PPr" runat="server" AutoPostBack="True" Text="Pokaż opis powodu" />
        <asp:Button ID="Button_Dodaj_PPr" runat="server" Text="Dodaj powód premiowy" CausesValidation="False" />
        <asp:GridView ID="GridView_PPr" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowSorting="True" CellPadding="3" EmptyDataText="Brak powodów premiowych w tym okresie.">
        </asp:GridView>
    </asp:Panel>

    <hr />
    <asp:CheckBox ID="CheckBox_Pokaz_PPo" runat="server" AutoPostBack="True" Text="Pokaż potrącenia" Font-Bold="True" />
    <asp:Panel ID="Panel_PPo" runat="server">
        <asp:CheckBox ID="CheckBox_Wszystkie_Osoby_PPo" runat="server" AutoPostBack="True" Text="Wszystkie osoby" />
        <asp:DropDownList ID="DropDownList_Osoba_PPo" runat="server" AutoPostBack="True"></asp:DropDownList>
        <asp:CheckBox ID="CheckBox_Pokaz_Opis_PPo" runat="server" AutoPostBack="True" Text="Pokaż opis potrącenia" />
        <asp:Button ID="Button_Dodaj_PPo" runat="server" Text="Dodaj potrącenie" CausesValidation="False" />
        <asp:GridView ID="GridView_PPo" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowSorting="True" CellPadding="3" EmptyDataText="Brak potrąceń w tym okresie.">
        </asp:GridView>
    </asp:Panel>
</asp:Content>
