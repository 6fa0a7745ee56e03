<%@ Page Title="Użytkownik" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="OPE_Szczegoly.aspx.vb" Inherits="JK_WWW_Pulpit_Premiowy.OPE_Szczegoly" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <p>
        <asp:Button ID="Button_Powrot" runat="server" Text="Powrót" CausesValidation="False" />
        <asp:Label ID="Label24" runat="server" Font-Bold="True"></asp:Label>
    </p>
    <table>
        <tr>
            <td>Użytkownik:</td>
            <td><asp:Label ID="Label1" runat="server" Font-Bold="True"></asp:Label>
                <asp:CheckBox ID="CheckBox2" runat="server" Text="Zablokowany" /></td>
        </tr>
        <tr>
            <td>Typ:</td>
            <td><asp:RadioButtonList ID="RadioButtonList1" runat="server" AutoPostBack="True" RepeatDirection="Horizontal">
                    <asp:ListItem>Administrator</asp:ListItem>
                    <asp:ListItem>Kontrolny</asp:ListItem>
                    <asp:ListItem>Oceniający</asp:ListItem>
                    <asp:ListItem>Oceniany</asp:ListItem>
                </asp:RadioButtonList>
                <asp:CheckBox ID="CheckBox_Eksport_OPT" runat="server" Text="Eksport do Optimy" /></td>
        </tr>
        <tr style="vertical-align: top;">
            <td>Pracownik:</td>
            <td><asp:TextBox ID="TextBox_Kontrahent_Szukaj" runat="server"></asp:TextBox>
                <asp:Button ID="Button_Kontrahent_Szukaj" runat="server" Text="Szukaj" CausesValidation="False" /><br />
                <asp:ListBox ID="ListBox1" runat="server" Rows="10" Width="400px"></asp:ListBox>
                <asp:CustomValidator ID="CustomValidator2" runat="server" ErrorMessage="Wybierz pracownika!" ForeColor="Red"></asp:CustomValidator></td>
        </tr>
        <tr>
            <td>Login:</td>
            <td><asp:TextBox ID="TextBox_Login" runat="server"></asp:TextBox>
                <asp:RequiredFieldValidator ID="RequiredFieldValidator8" runat="server" ControlToValidate="TextBox_Login" ErrorMessage="Podaj login!" ForeColor="Red"></asp:RequiredFieldValidator>
                <asp:CustomValidator ID="CustomValidator1" runat="server" ErrorMessage="Taki login już istnieje!" ForeColor="Red"></asp:CustomValidator></td>
        </tr>
        <tr>
            <td>Hasło:</td>
            <td><asp:TextBox ID="TextBox_Haslo" runat="server" TextMode="Password"></asp:TextBox>
                <asp:CustomValidator ID="CustomValidator3" runat="server" ErrorMessage="Podaj hasło!" ForeColor="Red"></asp:CustomValidator>
                <asp:CustomValidator ID="CustomValidator4" runat="server" ErrorMessage="Hasło musi mieć co najmniej 8 znaków, w tym wielką literę, małą literę, cyfrę i znak specjalny!" ForeColor="Red"></asp:CustomValidator></td>
        </tr>
        <tr>
            <td></td>
            <td><asp:Button ID="Button_Zapisz" runat="server" Text="Zapisz" /></td>
        </tr>
    </table>
    <asp:Panel ID="Panel2" runat="server" Visible="False">
        <b>Oceniani:</b>
        <asp:GridView ID="GridView2" runat="server" CellPadding="3"></asp:GridView>
    </asp:Panel>
</asp:Content>
