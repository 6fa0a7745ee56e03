<%@ Page Title="Konfiguracja" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Knf.aspx.vb" Inherits="JK_WWW_Pulpit_Premiowy.Knf" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <p>
        <asp:Button ID="Button_Powrot" runat="server" Text="Powrót" CausesValidation="False" />
        <asp:Label ID="Label2" runat="server" Text="KONFIGURACJA" Font-Bold="True"></asp:Label>
    </p>

    <h4><asp:CheckBox ID="CheckBox_Pokaz_Salony" runat="server" Text="Pokaż regiony i salony" AutoPostBack="True" /></h4>
    <asp:Panel ID="Panel_Pokaz_Salony1" runat="server" Visible="False">
        <asp:Button ID="Button1" runat="server" Text="Odśwież" CausesValidation="False" />
        <asp:TreeView ID="TreeView_Regiony_Salony" runat="server" ShowLines="True"></asp:TreeView>
    </asp:Panel>

    <h4><asp:CheckBox ID="CheckBox_Pokaz_Premie" runat="server" Text="Pokaż powody premiowe" AutoPostBack="True" /></h4>
    <asp:Panel ID="Panel_Pokaz_PPr1" runat="server" Visible="False">
        <asp:Panel ID="Panel_PPr_1" runat="server">
            <asp:Button ID="Button_Dodaj_PPr" runat="server" Text="Dodaj powód premiowy" CausesValidation="False" />
            <asp:Button ID="Button_Odswiez_PPr" runat="server" Text="Odśwież" CausesValidation="False" />
        </asp:Panel>
        <asp:Panel ID="Panel_PPr_Dodaj" runat="server" Visible="False">
            <asp:Label ID="Label_PPr" runat="server" Text="POWÓD PREMIOWY" Font-Bold="True"></asp:Label>
            <table>
                <tr>
                    <td>Powód premiowy:</td>
                    <td><asp:TextBox ID="TextBox10" runat="server" Width="400px"></asp:TextBox>
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator9" runat="server" ControlToValidate="TextBox10" ErrorMessage="Podaj powód premiowy!" ForeColor="Red" ValidationGroup="PPr"></asp:RequiredFieldValidator>
                        <asp:CustomValidator ID="CustomValidator2" runat="server" ErrorMessage="Taki powód premiowy już istnieje!" ForeColor="Red" ValidationGroup="PPr"></asp:CustomValidator></td>
                </tr>
                <tr>
                    <td>Opis (interpretacja):</td>
                    <td><asp:TextBox ID="TextBox11" runat="server" TextMode="MultiLine" Rows="3" Width="400px"></asp:TextBox>
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator8" runat="server" ControlToValidate="TextBox11" ErrorMessage="Podaj opis!" ForeColor="Red" ValidationGroup="PPr"></asp:RequiredFieldValidator></td>
                </tr>
                <tr>
                    <td>Częstotliwość:</td>
                    <td><asp:DropDownList ID="DropDownList_PPr_kiedy" runat="server">
                            <asp:ListItem Value=""></asp:ListItem>
                            <asp:ListItem>jednorazowo</asp:ListItem>
                            <asp:ListItem>doraźnie</asp:ListItem>
                            <asp:ListItem>miesięcznie</asp:ListItem>
                            <asp:ListItem>kwartalnie</asp:ListItem>
                        </asp:DropDownList></td>
                </tr>
                <tr>
                    <td>Wartość (pkt):</td>
                    <td><asp:TextBox ID="TextBox13" runat="server" Width="80px"></asp:TextBox>
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator11" runat="server" ControlToValidate="TextBox13" ErrorMessage="Podaj wartość!" ForeColor="Red" ValidationGroup="PPr"></asp:RequiredFieldValidator></td>
                </tr>
                <tr>
                    <td>Ile salonów:</td>
                    <td><asp:DropDownList ID="DropDownList_PPr_kiedy0" runat="server">
                            <asp:ListItem Value="-1">bez ograniczeń</asp:ListItem>
                            <asp:ListItem Value="1">1</asp:ListItem>
                        </asp:DropDownList></td>
                </tr>
                <tr>
                    <td></td>
                    <td><asp:Button ID="Button_Zapisz_PPr" runat="server" Text="Zapisz" ValidationGroup="PPr" />
                        <asp:Button ID="Button_Anuluj_PPr" runat="server" Text="Anuluj" CausesValidation="False" /></td>
                </tr>
            </table>
        </asp:Panel>
        <asp:GridView ID="GridView_PPr" runat="server" AllowSorting="True" AutoGenerateColumns="False" CellPadding="3"></asp:GridView>
    </asp:Panel>

    <h4><asp:CheckBox ID="CheckBox_Pokaz_Potracenia" runat="server" Text="Pokaż potrącenia" AutoPostBack="True" /></h4>
    <asp:Panel ID="Panel_Pokaz_PPo1" runat="server" Visible="False">
        <asp:Panel ID="Panel_PPo_1" runat="server">
            <asp:Button ID="Button_Dodaj_PPo" runat="server" Text="Dodaj potrącenie" CausesValidation="False" />
            <asp:Button ID="Button_Odswiez_PPo" runat="server" Text="Odśwież" CausesValidation="False" />
        </asp:Panel>
        <asp:Panel ID="Panel_PPo_Dodaj" runat="server" Visible="False">
            <asp:Label ID="Label_PPo" runat="server" Text="POTRĄCENIE" Font-Bold="True"></asp:Label>
            <table>
                <tr>
                    <td>Potrącenie:</td>
                    <td><asp:TextBox ID="TextBox5" runat="server" Width="400px"></asp:TextBox>
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator13" runat="server" ControlToValidate="TextBox5" ErrorMessage="Podaj potrącenie!" ForeColor="Red" ValidationGroup="PPo"></asp:RequiredFieldValidator>
                        <asp:CustomValidator ID="CustomValidator3" runat="server" ErrorMessage="Takie potrącenie już istnieje!" ForeColor="Red" ValidationGroup="PPo"></asp:CustomValidator></td>
                </tr>
                <tr>
                    <td>Opis (interpretacja):</td>
                    <td><asp:TextBox ID="TextBox9" runat="server" TextMode="MultiLine" Rows="3" Width="400px"></asp:TextBox>
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator16" runat="server" ControlToValidate="TextBox9" ErrorMessage="Podaj opis!" ForeColor="Red" ValidationGroup="PPo"></asp:RequiredFieldValidator></td>
                </tr>
                <tr>
                    <td>Częstotliwość:</td>
                    <td><asp:DropDownList ID="DropDownList_PPo_kiedy" runat="server">
                            <asp:ListItem Value=""></asp:ListItem>
                            <asp:ListItem>jednorazowo</asp:ListItem>
                            <asp:ListItem>doraźnie</asp:ListItem>
                            <asp:ListItem>miesięcznie</asp:ListItem>
                            <asp:ListItem>kwartalnie</asp:ListItem>
                        </asp:DropDownList></td>
                </tr>
                <tr>
                    <td>Wartość (PLN):</td>
                    <td><asp:TextBox ID="TextBox7" runat="server" Width="80px"></asp:TextBox>
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator15" runat="server" ControlToValidate="TextBox7" ErrorMessage="Podaj wartość!" ForeColor="Red" ValidationGroup="PPo"></asp:RequiredFieldValidator></td>
                </tr>
                <tr>
                    <td></td>
                    <td><asp:Button ID="Button_Zapisz_PPo" runat="server" Text="Zapisz" ValidationGroup="PPo" />
                        <asp:Button ID="Button_Anuluj_PPo" runat="server" Text="Anuluj" CausesValidation="False" /></td>
                </tr>
            </table>
        </asp:Panel>
        <asp:GridView ID="GridView_PPo" runat="server" AllowSorting="True" AutoGenerateColumns="False" CellPadding="3"></asp:GridView>
    </asp:Panel>

    <h4><asp:CheckBox ID="CheckBox_Pokaz_Userow" runat="server" Text="Pokaż użytkowników" AutoPostBack="True" /></h4>
    <asp:Panel ID="Panel_Pokaz_Userzy1" runat="server" Visible="False">
        <asp:RadioButtonList ID="RadioButtonList1" runat="server" AutoPostBack="True" RepeatDirection="Horizontal">
            <asp:ListItem>Administrator</asp:ListItem>
            <asp:ListItem>Kontrolny</asp:ListItem>
            <asp:ListItem>Oceniający</asp:ListItem>
            <asp:ListItem>Oceniany</asp:ListItem>
        </asp:RadioButtonList>
        <asp:CheckBox ID="CheckBox1" runat="server" Text="Pokaż także zablokowanych" AutoPostBack="True" />
        <asp:Button ID="Button_Dodaj_OPE" runat="server" Text="Dodaj użytkownika" CausesValidation="False" />
        <asp:GridView ID="GridView1" runat="server" AllowSorting="True" AutoGenerateColumns="False" CellPadding="3"></asp:GridView>
    </asp:Panel>

    <h4><asp:CheckBox ID="CheckBox_Pokaz_Blokowanie_Okresow" runat="server" Text="Pokaż blokowanie okresów" AutoPostBack="True" /></h4>
    <asp:Panel ID="Panel_Pokaz_Blokowanie_Okresow" runat="server" Visible="False">
        <table>
            <tr style="vertical-align: top;">
                <td>
                    <b>Potrącenia (miesiące salonów)</b>
                    <asp:RadioButtonList ID="RadioButtonList_PPo" runat="server" AutoPostBack="True" RepeatDirection="Horizontal">
                        <asp:ListItem>Wszystkie</asp:ListItem>
                        <asp:ListItem>Zablokowane</asp:ListItem>
                        <asp:ListItem>Niezablokowane</asp:ListItem>
                    </asp:RadioButtonList>
                    <asp:GridView ID="GridView_Blokowanie_PPo" runat="server" AutoGenerateColumns="False" CellPadding="3">
                        <Columns>
                            <asp:BoundField DataField="rok_miesiac" HeaderText="Rok i miesiąc" />
                            <asp:BoundField DataField="Region" HeaderText="R" />
                            <asp:BoundField DataField="Salon" HeaderText="S" />
                            <asp:CheckBoxField DataField="Blokada" HeaderText="Blokada" />
                            <asp:CheckBoxField DataField="Eksport" HeaderText="Eksport" />
                            <asp:TemplateField HeaderText="Zablokuj"><ItemTemplate><asp:Button ID="Button_B" runat="server" CommandName="B" Text="B" CausesValidation="False" /></ItemTemplate></asp:TemplateField>
                            <asp:TemplateField HeaderText="Odblokuj"><ItemTemplate><asp:Button ID="Button_O" runat="server" CommandName="O" Text="O" CausesValidation="False" /></ItemTemplate></asp:TemplateField>
                            <asp:BoundField DataField="Pbo_ID" HeaderText="ID" />
                            <asp:BoundField DataField="Pe_Region" HeaderText="Pe_Region" />
                            <asp:BoundField DataField="Pe_Salon" HeaderText="Pe_Salon" />
                        </Columns>
                    </asp:GridView>
                    <asp:Button ID="Button_Blokowanie_PPo_Zablokuj_Wszystkie" runat="server" Text="Zablokuj wszystkie" CausesValidation="False" />
                </td>
                <td>
                    <b>Premie (miesiące salonów)</b>
                    <asp:RadioButtonList ID="RadioButtonList_PPr" runat="server" AutoPostBack="True" RepeatDirection="Horizontal">
                        <asp:ListItem>Wszystkie</asp:ListItem>
                        <asp:ListItem>Zablokowane</asp:ListItem>
                        <asp:ListItem>Niezablokowane</asp:ListItem>
                    </asp:RadioButtonList>
                    <asp:GridView ID="GridView_Blokowanie_PPr" runat="server" AutoGenerateColumns="False" CellPadding="3">
                        <Columns>
                            <asp:BoundField DataField="rok_miesiac" HeaderText="Rok i miesiąc" />
                            <asp:BoundField DataField="Region" HeaderText="R" />
                            <asp:BoundField DataField="Salon" HeaderText="S" />
                            <asp:CheckBoxField DataField="Blokada" HeaderText="Blokada" />
                            <asp:CheckBoxField DataField="Eksport" HeaderText="Eksport" />
                            <asp:TemplateField HeaderText="Zablokuj"><ItemTemplate><asp:Button ID="Button_B" runat="server" CommandName="B" Text="B" CausesValidation="False" /></ItemTemplate></asp:TemplateField>
                            <asp:TemplateField HeaderText="Odblokuj"><ItemTemplate><asp:Button ID="Button_O" runat="server" CommandName="O" Text="O" CausesValidation="False" /></ItemTemplate></asp:TemplateField>
                            <asp:BoundField DataField="Pbo_ID" HeaderText="ID" />
                            <asp:BoundField DataField="Pe_Region" HeaderText="Pe_Region" />
                            <asp:BoundField DataField="Pe_Salon" HeaderText="Pe_Salon" />
                        </Columns>
                    </asp:GridView>
                    <asp:Button ID="Button_Blokowanie_PPr_Zablokuj_Wszystkie" runat="server" Text="Zablokuj wszystkie" CausesValidation="False" />
                </td>
            </tr>
        </table>
    </asp:Panel>
</asp:Content>
