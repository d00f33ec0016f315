<%@ Page Language="VB" AutoEventWireup="false" Inherits="SearchAttributes" %>
<html>
<head><title>Search service-level documentation</title></head>
<body style="background-color:<%= background %>; color:<%= font %>">
<form id="form1" runat="server">
<div style="background-color:<%= hf_background %>; color:<%= hf_font %>; border-bottom:2px solid <%= line %>">
    <asp:Label ID="lblLoggedInAs" runat="server" />
    <asp:ImageButton ID="btnPri" runat="server" AlternateText="Primary language" OnClick="btnPri_Click" />
    <asp:ImageButton ID="btnSec" runat="server" AlternateText="Secondary language" OnClick="btnSec_Click" />
    <asp:ImageButton ID="btnLogin" runat="server" AlternateText="Logout" OnClick="btnLogout_Click" />
</div>
<table style="border:1px solid <%= line %>">
    <tr><td>Documentation no</td><td><asp:TextBox ID="txtdocumentation_no" runat="server" /></td></tr>
    <tr><td>Application no</td><td><asp:TextBox ID="txtapplication_no" runat="server" /></td></tr>
    <tr><td>Application class</td><td><asp:TextBox ID="txtapplication_class" runat="server" /></td></tr>
    <tr><td>SLA core time</td><td><asp:TextBox ID="txtsla_coretime" runat="server" /></td></tr>
    <tr><td>SLA response time</td><td><asp:TextBox ID="txtsla_responsetime" runat="server" /></td></tr>
    <tr><td>SLA RTO</td><td><asp:TextBox ID="txtsla_rto" runat="server" /></td></tr>
    <tr><td>Production start date</td><td><asp:TextBox ID="txtproduction_start_date" runat="server" /></td></tr>
    <tr><td>Business contact name</td><td><asp:TextBox ID="txtbp_contact_name" runat="server" /></td></tr>
    <tr><td>IT support name</td><td><asp:TextBox ID="txtit_support_name" runat="server" /></td></tr>
    <tr><td>SLA review frequency</td><td><asp:DropDownList ID="ddwnlsla_review_frequency" runat="server">
        <asp:ListItem Value="" />
        <asp:ListItem>Monthly</asp:ListItem>
        <asp:ListItem>Quarterly</asp:ListItem>
        <asp:ListItem>Half-yearly</asp:ListItem>
        <asp:ListItem>Yearly</asp:ListItem>
    </asp:DropDownList></td></tr>
    <tr><td>SLA last reviewed date</td><td><asp:TextBox ID="txtsla_last_reviewed_date" runat="server" /></td></tr>
    <tr><td>Primary language text</td><td><asp:TextBox ID="txtpri_lang_text" runat="server" /></td></tr>
    <tr><td>Secondary language text</td><td><asp:TextBox ID="txtsec_lang_text" runat="server" /></td></tr>
    <tr><td>Primary language URL</td><td><asp:TextBox ID="txtpri_url" runat="server" /></td></tr>
    <tr><td>Secondary language URL</td><td><asp:TextBox ID="txtsec_url" runat="server" /></td></tr>
</table>
<asp:Button ID="btnSearch" runat="server" Text="Search" OnClick="btnSearch_Click" />
<asp:Button ID="btnAdd" runat="server" Text="Add" OnClick="btnAdd_Click" />
</form>
</body>
</html>
