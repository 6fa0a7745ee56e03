<%@ Page Title="Wylogowano" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Wylogowano.aspx.vb" Inherits="JK_WWW_Pulpit_Premiowy.Wylogowano" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <p><asp:Label ID="Label2" runat="server" Text="Wylogowano z pulpitu premiowego."></asp:Label></p>
    <p><asp:Label ID="Label3" runat="server" ForeColor="Red"></asp:Label></p>
    <asp:Button ID="Button_Logowanie" runat="server" Text="Zaloguj ponownie" />
</asp:Content>
