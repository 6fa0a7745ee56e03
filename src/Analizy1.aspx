<%@ Page Title="Analizy" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Analizy1.aspx.vb" Inherits="JK_WWW_Pulpit_Premiowy.Analizy1" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Button ID="Button_Powrot" runat="server" Text="Powrót" CausesValidation="False" />
    <asp:Label ID="Label1" runat="server" Text="Analizy" Font-Bold="True" Font-Size="Large"></asp:Label>
    <table>
        <tr>
            <td><asp:RadioButton ID="RadioButton1" runat="server" GroupName="Zakres" Text="Region:" AutoPostBack="True" /></td>
            <td><asp:DropDownList ID="DropDownList_Region" runat="server" AutoPostBack="True"></asp:DropDownList></td>
        </tr>
        <tr>
            <td><asp:RadioButton ID="RadioButton2" runat="server" GroupName="Zakres" Text="Salon:" AutoPostBack="True" /></td>
            <td><asp:DropDownList ID="DropDownList_Salon" runat="server" AutoPostBack="True"></asp:DropDownList></td>
        </tr>
        <tr>
            <td>Kwartał:</td>
            <td><asp:DropDownList ID="DropDownList_Kwartal" runat="server" AutoPostBack="True">
                    <asp:ListItem Value="1">I kwartał</asp:ListItem>
                    <asp:ListItem Value="2">II kwartał</asp:ListItem>
                    <asp:ListItem Value="3">III kwartał</asp:ListItem>
                    <asp:ListItem Value="4">IV kwartał</asp:ListItem>
                </asp:DropDownList>
                Rok: <asp:TextBox ID="TextBox_Rok" runat="server" AutoPostBack="True" Width="60px"></asp:TextBox>
                <asp:Button ID="Button_Odswiez" runat="server" Text="Odśwież" CausesValidation="False" /></td>
        </tr>
        <tr>
            <td colspan="2"><asp:CheckBox ID="CheckBox1" runat="server" Text="Pokaż nazwiska" AutoPostBack="True" />
                <asp:CheckBox ID="CheckBox2" runat="server" Text="Duże wykresy" AutoPostBack="True" /></td>
        </tr>
    </table>
    <h4>Powody premiowe - suma punktów</h4>
    <asp:Chart ID="Chart1" runat="server"><Series><asp:Series Name="Series1"></asp:Series></Series><ChartAreas><asp:ChartArea Name="ChartArea1"></asp:ChartArea></ChartAreas></asp:Chart>
    <h4>Powody premiowe - liczba</h4>
    <asp:Chart ID="Chart2" runat="server"><Series><asp:Series Name="Series1"></asp:Series></Series><ChartAreas><asp:ChartArea Name="ChartArea1"></asp:ChartArea></ChartAreas></asp:Chart>
    <h4>Potrącenia - suma</h4>
    <asp:Chart ID="Chart3" runat="server"><Series><asp:Series Name="Series1"></asp:Series></Series><ChartAreas><asp:ChartArea Name="ChartArea1"></asp:ChartArea></ChartAreas></asp:Chart>
    <h4>Potrącenia - liczba</h4>
    <asp:Chart ID="Chart4" runat="server"><Series><asp:Series Name="Series1"></asp:Series></Series><ChartAreas><asp:ChartArea Name="ChartArea1"></asp:ChartArea></ChartAreas></asp:Chart>
</asp:Content>
