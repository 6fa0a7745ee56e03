<%@ Page Title="Premie" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Analizy2.aspx.vb" Inherits="JK_WWW_Pulpit_Premiowy.Analizy2" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Button ID="Button_Powrot" runat="server" Text="Powrót" CausesValidation="False" />
    <asp:Label ID="Label1" runat="server" Text="Premie kwartalne" Font-Bold="True" Font-Size="Large"></asp:Label>
    <table>
        <tr>
            <td>Region:</td>
            <td><asp:DropDownList ID="DropDownList_Region" runat="server" AutoPostBack="True"></asp:DropDownList>
                salonów: <asp:Label ID="Label7" runat="server"></asp:Label></td>
        </tr>
        <tr>
            <td>Kwartał:</td>
            <td><asp:DropDownList ID="DropDownList_Kwartal" runat="server" AutoPostBack="True">
                    <asp:ListItem Value="1">I kwartał</asp:ListItem>
                    <asp:ListItem Value="2">II kwartał</asp:ListItem>
                    <asp:ListItem Value="3">III kwartał</asp:ListItem>
                    <asp:ListItem Value="4">IV kwartał</asp:ListItem>
                </asp:DropDownList>
                Rok: <asp:TextBox ID="TextBox_Rok" runat="server" AutoPostBack="True" Width="60px"></asp:TextBox></td>
        </tr>
        <tr><td>Zasilenie bazowe:</td><td><asp:Label ID="Label2" runat="server"></asp:Label></td></tr>
        <tr><td>Zasilenie niestandardowe:</td><td><asp:Label ID="Label6" runat="server"></asp:Label></td></tr>
        <tr><td>Z potrąceń:</td><td><asp:Label ID="Label_Z_Potracenia" runat="server"></asp:Label></td></tr>
        <tr><td>Inne:</td><td><asp:Label ID="Label4" runat="server"></asp:Label></td></tr>
        <tr><td>Razem środki:</td><td><asp:Label ID="Label5" runat="server" Font-Bold="True"></asp:Label></td></tr>
        <tr><td>Dostępne:</td><td><asp:Label ID="Label_B_dostepny" runat="server"></asp:Label></td></tr>
        <tr><td>Zatwierdzone:</td><td><asp:Label ID="Label_B_wykozystany" runat="server"></asp:Label></td></tr>
        <tr><td>Pozostało:</td><td><asp:Label ID="Label_B_dostepny1" runat="server"></asp:Label></td></tr>
        <tr><td>Niezatwierdzone:</td><td><asp:Label ID="Label_B_wykozystany_NZ" runat="server"></asp:Label></td></tr>
    </table>
    <asp:RadioButtonList ID="RadioButtonList_Osoby" runat="server" AutoPostBack="True" RepeatDirection="Horizontal">
        <asp:ListItem Value="0">Wszystkie osoby</asp:ListItem>
        <asp:ListItem Value="1">Wybrane osoby</asp:ListItem>
    </asp:RadioButtonList>
    <asp:CheckBoxList ID="CheckBoxList_Wybrane_Osoby" runat="server" RepeatColumns="4"></asp:CheckBoxList>
    <asp:Button ID="Button_Odswiez_Zasilenie" runat="server" Text="Pokaż wybrane" CausesValidation="False" />
    <asp:CheckBox ID="CheckBox1" runat="server" Text="Pokaż nazwiska" AutoPostBack="True" />
    <asp:CheckBox ID="CheckBox3" runat="server" Text="Duże wykresy" AutoPostBack="True" />
    <asp:GridView ID="GridView_Premie" runat="server" AutoGenerateColumns="False" CellPadding="3">
        <Columns>
            <asp:TemplateField HeaderText="Osoba / kwota / zatwierdzone / wypłacone / odrzucone / opis / uwagi">
                <ItemTemplate>
                    <asp:Label ID="Label1" runat="server" Width="220px"></asp:Label>
                    <asp:TextBox ID="TextBox1" runat="server" Width="70px"></asp:TextBox>
                    <asp:CheckBox ID="CheckBox1" runat="server" Text="zatw." />
                    <asp:CheckBox ID="CheckBox2" runat="server" Text="wyp." />
                    <asp:CheckBox ID="CheckBox3" runat="server" Text="odrz." />
                    <asp:TextBox ID="TextBox2" runat="server" Width="200px"></asp:TextBox>
                    <asp:TextBox ID="TextBox3" runat="server" Width="200px"></asp:TextBox>
                </ItemTemplate>
            </asp:TemplateField>
            <asp:BoundField DataField="Osoba" HeaderText="Osoba" />
            <asp:BoundField DataField="Kwota" HeaderText="Kwota" />
            <asp:BoundField DataField="Zatw" HeaderText="Zatw" />
            <asp:BoundField DataField="Wys" HeaderText="Wys" />
            <asp:BoundField DataField="Opis" HeaderText="Opis" HtmlEncode="False" NullDisplayText=" " />
            <asp:BoundField DataField="Odrzucone" HeaderText="Odrzucone" />
            <asp:BoundField DataField="Uwagi" HeaderText="Uwagi" HtmlEncode="False" NullDisplayText=" " />
            <asp:BoundField DataField="Pe_Osoba" HeaderText="Pe_Osoba" />
        </Columns>
    </asp:GridView>
    <asp:Button ID="Button_Zapisz_Zasilenie" runat="server" Text="Zapisz" CausesValidation="False" />
    <asp:CustomValidator ID="CustomValidator_Zapis" runat="server" ErrorMessage="Nie wszystkie wiersze zostały zapisane - sprawdź kwoty!" ForeColor="Red"></asp:CustomValidator>
    <h4>Powody premiowe - suma punktów</h4>
    <asp:Chart ID="Chart1" runat="server"><Series><asp:Series Name="Series1"></asp:Series></Series><ChartAreas><asp:ChartArea Name="ChartArea1"></asp:ChartArea></ChartAreas></asp:Chart>
    <h4>Powody premiowe - liczba</h4>
    <asp:Chart ID="Chart2" runat="server"><Series><asp:Series Name="Series1"></asp:Series></Series><ChartAreas><asp:ChartArea Name="ChartArea1"></asp:ChartArea></ChartAreas></asp:Chart>
    <h4>Potrącenia - suma</h4>
    <asp:Chart ID="Chart3" runat="server"><Series><asp:Series Name="Series1"></asp:Series></Series><ChartAreas><asp:ChartArea Name="ChartArea1"></asp:ChartArea></ChartAreas></asp:Chart>
    <h4>Potrącenia - liczba</h4>
    <asp:Chart ID="Chart4" runat="server"><Series><asp:Series Name="Series1"></asp:Series></Series><ChartAreas><asp:ChartArea Name="ChartArea1"></asp:ChartArea></ChartAreas></asp:Chart>
</asp:Content>
