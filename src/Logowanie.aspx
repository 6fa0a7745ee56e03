<%@ Page Title="Logowanie" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Logowanie.aspx.vb" Inherits="JK_WWW_Pulpit_Premiowy.Logowanie" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h3>Logowanie</h3>
    <table>
        <tr>
            <td>Login:</td>
            <td><asp:TextBox ID="TextBox_USER_Logowanie" runat="server"></asp:TextBox>
                <asp:RequiredFieldValidator ID="RequiredFieldValidator8" runat="server" ControlToValidate="TextBox_USER_Logowanie" ErrorMessage="Podaj login!" ForeColor="Red"></asp:RequiredFieldValidator></td>
        </tr>
        <tr>
            <td>Hasło:</td>
            <td><asp:TextBox ID="TextBox_Haslo_Logowanie" runat="server" TextMode="Password"></asp:TextBox>
                <asp:RequiredFieldValidator ID="RequiredFieldValidator9" runat="server" ControlToValidate="TextBox_Haslo_Logowanie" ErrorMessage="Podaj hasło!" ForeColor="Red"></asp:RequiredFieldValidator></td>
        </tr>
        <tr>
            <td></td>
            <td><asp:TextBox ID="TextBox1" runat="server" Visible="False"></asp:TextBox>
                <asp:Button ID="Button_Logowanie" runat="server" Text="Zaloguj" /></td>
        </tr>
    </table>
</asp:Content>
