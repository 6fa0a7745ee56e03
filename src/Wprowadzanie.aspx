<%@ Page Title="Wprowadzanie" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Wprowadzanie.aspx.vb" Inherits="JK_WWW_Pulpit_Premiowy.Wprowadzanie" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Button ID="Button_Powrot" runat="server" Text="Powrót" CausesValidation="False" />
    <h3><asp:Label ID="Label1" runat="server"></asp:Label></h3>
    <table>
        <tr>
            <td>Region:</td>
            <td><asp:DropDownList ID="DropDownList_Region" runat="server" AutoPostBack="True"></asp:DropDownList></td>
        </tr>
        <tr>
            <td>Kwartał / rok:</td>
            <td><asp:DropDownList ID="DropDownList_Kwartal" runat="server" AutoPostBack="True">
                    <asp:ListItem Value="1">I kwartał</asp:ListItem>
                    <asp:ListItem Value="2">II kwartał</asp:ListItem>
                    <asp:ListItem Value="3">III kwartał</asp:ListItem>
                    <asp:ListItem Value="4">IV kwartał</asp:ListItem>
                </asp:DropDownList>
                <asp:TextBox ID="TextBox_Rok" runat="server" Width="60px"></asp:TextBox></td>
        </tr>
        <tr>
            <td>Salon:</td>
            <td><asp:DropDownList ID="DropDownList_Salon" runat="server" AutoPostBack="True"></asp:DropDownList>
                <asp:CustomValidator ID="CustomValidator_Salony" runat="server" ErrorMessage="Brak salonów w regionie!" ForeColor="Red"></asp:CustomValidator></td>
        </tr>
        <tr>
            <td colspan="2"><asp:Panel ID="Panel_Uwzgledniaj" runat="server">Uwzględnij w:
                <asp:DropDownList ID="DropDownList_Misiac_Uwzglednij" runat="server">
                    <asp:ListItem>Styczeń</asp:ListItem>
                    <asp:ListItem>Luty</asp:ListItem>
                    <asp:ListItem>Marzec</asp:ListItem>
                    <asp:ListItem>Kwiecień</asp:ListItem>
                    <asp:ListItem>Maj</asp:ListItem>
                    <asp:ListItem>Czerwiec</asp:ListItem>
                    <asp:ListItem>Lipiec</asp:ListItem>
                    <asp:ListItem>Sierpień</asp:ListItem>
                    <asp:ListItem>Wrzesień</asp:ListItem>
                    <asp:ListItem>Październik</asp:ListItem>
                    <asp:ListItem>Listopad</asp:ListItem>
                    <asp:ListItem>Grudzień</asp:ListItem>
                </asp:DropDownList>
                <asp:TextBox ID="TextBox_Rok_Uwzglednij" runat="server" Width="60px"></asp:TextBox></asp:Panel></td>
        </tr>
        <tr>
            <td>Oceniany:</td>
            <td><asp:DropDownList ID="DropDownList_Oceniany" runat="server" AutoPostBack="True"></asp:DropDownList>
                <asp:TextBox ID="TextBox_Oceniany_Szukaj" runat="server"></asp:TextBox>
                <asp:Button ID="Button_Szukaj" runat="server" Text="Szukaj" CausesValidation="False" />
                <asp:CustomValidator ID="CustomValidator_Oceniany" runat="server" ErrorMessage="Brak pracowników w salonie!" ForeColor="Red"></asp:CustomValidator></td>
        </tr>
        <tr>
            <td>Zatrudniony od / do:</td>
            <td><asp:TextBox ID="TextBox_Data_zatr_od" runat="server" ReadOnly="True" Width="90px"></asp:TextBox>
                <asp:TextBox ID="TextBox_Data_zatr_do" runat="server" ReadOnly="True" Width="90px"></asp:TextBox></td>
        </tr>
        <tr>
            <td>Data zdarzenia:</td>
            <td><asp:TextBox ID="TextBox_Data_Oceny" runat="server" AutoPostBack="True" Width="90px"></asp:TextBox> (rrrr-mm-dd)
                <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="TextBox_Data_Oceny" ErrorMessage="Data spoza wybranego kwartału!" ForeColor="Red"></asp:RequiredFieldValidator>
                <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="TextBox_Data_Oceny" ErrorMessage="Miesiąc jest zablokowany - zapis niemożliwy!" ForeColor="Red"></asp:RequiredFieldValidator></td>
        </tr>
        <tr>
            <td>Typ powodu:</td>
            <td><asp:RadioButtonList ID="RadioButtonList_Typ_Powodu" runat="server" AutoPostBack="True" RepeatDirection="Horizontal"></asp:RadioButtonList></td>
        </tr>
        <tr>
            <td>Powód:</td>
            <td><asp:DropDownList ID="DropDownList_Powod" runat="server" AutoPostBack="True"></asp:DropDownList><br />
                <asp:Label ID="Label_Powod" runat="server" Font-Italic="True"></asp:Label></td>
        </tr>
        <tr>
            <td>Uzasadnienie:</td>
            <td><asp:TextBox ID="TextBox_Uzasadnienie" runat="server" TextMode="MultiLine" Rows="4" Columns="60"></asp:TextBox>
                <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="TextBox_Uzasadnienie" ErrorMessage="Podaj uzasadnienie!" ForeColor="Red"></asp:RequiredFieldValidator></td>
        </tr>
        <tr>
            <td></td>
            <td><asp:Button ID="Button_Zapisz" runat="server" Text="Zapisz" />
                <asp:CustomValidator ID="CustomValidator_Zapis" runat="server" ErrorMessage="Zapis nie powiódł się!" ForeColor="Red"></asp:CustomValidator></td>
        </tr>
    </table>
</asp:Content>
