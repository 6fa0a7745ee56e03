<%@ Page Title="Eksport OPT" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Eksport_OPT.aspx.vb" Inherits="JK_WWW_Pulpit_Premiowy.Eksport_OPT" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Button ID="Button_Powrot" runat="server" Text="Powrót" CausesValidation="False" />
    <asp:Label ID="Label2" runat="server" Text="Eksport do Optimy" Font-Bold="True" Font-Size="Large"></asp:Label>
    <br />
    <asp:CheckBox ID="CheckBox_Pokaz_Blokowanie_Okresow" runat="server" Text="Pokaż blokowanie i eksport okresów" AutoPostBack="True" />
    <asp:Panel ID="Panel_Pokaz_Blokowanie_Okresow" runat="server" Visible="False">
        <h4>Potrącenia - miesiące salonów</h4>
        <asp:RadioButtonList ID="RadioButtonList_PPo" runat="server" AutoPostBack="True" RepeatDirection="Horizontal">
            <asp:ListItem Value="0">Wszystkie</asp:ListItem>
            <asp:ListItem Value="1">Eksportowane</asp:ListItem>
            <asp:ListItem Value="2">Nieeksportowane</asp:ListItem>
        </asp:RadioButtonList>
        <asp:GridView ID="GridView_Blokowanie_PPo" runat="server" AutoGenerateColumns="False" CellPadding="3">
            <Columns>
                <asp:BoundField DataField="rok_miesiac" HeaderText="Rok i miesiąc" />
                <asp:BoundField DataField="Region" HeaderText="R" />
                <asp:BoundField DataField="Salon" HeaderText="S" />
                <asp:CheckBoxField DataField="Blokada" HeaderText="Blokada" />
                <asp:CheckBoxField DataField="Eksport" HeaderText="Eksport" />
                <asp:ButtonField ButtonType="Button" CommandName="E" Text="E" HeaderText="Eksportuj" CausesValidation="True" />
                <asp:ButtonField ButtonType="Button" CommandName="P" Text="P" HeaderText="Propozycja" CausesValidation="True" />
                <asp:BoundField DataField="Pbo_ID" HeaderText="ID" />
                <asp:BoundField DataField="Pe_Region" HeaderText="Pe_Region" />
                <asp:BoundField DataField="Pe_Salon" HeaderText="Pe_Salon" />
            </Columns>
        </asp:GridView>
        <asp:Button ID="Button_Blokowanie_PPo_Zablokuj_Wszystkie" runat="server" Text="Zablokuj wszystkie" CausesValidation="False" />
        <h4>Premie - kwartały regionów</h4>
        <asp:RadioButtonList ID="RadioButtonList_PPr" runat="server" AutoPostBack="True" RepeatDirection="Horizontal">
            <asp:ListItem Value="0">Wszystkie</asp:ListItem>
            <asp:ListItem Value="1">Eksportowane</asp:ListItem>
            <asp:ListItem Value="2">Nieeksportowane</asp:ListItem>
        </asp:RadioButtonList>
        <asp:GridView ID="GridView_Blokowanie_PPr" runat="server" AutoGenerateColumns="False" CellPadding="3">
            <Columns>
                <asp:BoundField DataField="rok_miesiac" HeaderText="Rok i kwartał" />
                <asp:BoundField DataField="Region" HeaderText="Region" />
                <asp:CheckBoxField DataField="Blokada" HeaderText="Blokada" />
                <asp:CheckBoxField DataField="Eksport" HeaderText="Eksport" />
                <asp:ButtonField ButtonType="Button" CommandName="E" Text="E" HeaderText="Eksportuj" CausesValidation="True" />
                <asp:ButtonField ButtonType="Button" CommandName="P" Text="P" HeaderText="Propozycja" CausesValidation="True" />
                <asp:BoundField DataField="Pe_Region" HeaderText="R" />
            </Columns>
        </asp:GridView>
        <asp:Button ID="Button_Blokowanie_PPr_Zablokuj_Wszystkie" runat="server" Text="Eksportuj wszystkie" CausesValidation="False" />
    </asp:Panel>
</asp:Content>
