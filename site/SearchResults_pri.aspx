<%@ Page Language="VB" AutoEventWireup="false" Inherits="SearchResults" %>
<html>
<head><title>Service-level documentation: search results</title></head>
<body style="background-color:<%= background %>; color:<%= font %>">
<form id="form1" runat="server">
<div style="background-color:<%= hf_background %>; color:<%= hf_font %>; border-bottom:2px solid <%= line %>">
    <asp:Label ID="lblLoggedInAs" runat="server" />
    <asp:ImageButton ID="btnPri" runat="server" AlternateText="Primary language" OnClick="btnPri_Click" />
    <asp:ImageButton ID="btnSec" runat="server" AlternateText="Secondary language" OnClick="btnSec_Click" />
    <asp:ImageButton ID="btnLogin" runat="server" AlternateText="Logout" OnClick="btnLogout_Click" />
</div>
<asp:ImageButton ID="btnCSV" runat="server" AlternateText="CSV" OnClick="btnCSV_Click" />
<asp:ImageButton ID="btnXML" runat="server" AlternateText="XML" OnClick="btnXML_Click" />
<asp:ImageButton ID="btnPrint" runat="server" AlternateText="Print" OnClick="btnPrint_Click" />
<asp:Button ID="btnAdd" runat="server" Text="Add" OnClick="btnAdd_Click" />
<asp:AccessDataSource ID="dssvc_system_documentation" runat="server" DataFile="~/App_Data/cyvelix.mdb" />
<asp:GridView ID="gvsvc_system_documentation" runat="server" DataSourceID="dssvc_system_documentation">
    <Columns>
        <asp:HyperLinkField Text="View" DataNavigateUrlFields="documentation_no" DataNavigateUrlFormatString="DataOperations_pri.aspx?lang=pri&amp;mode=view&amp;documentation_no={0}" />
        <asp:HyperLinkField Text="Update" DataNavigateUrlFields="documentation_no" DataNavigateUrlFormatString="DataOperations_pri.aspx?lang=pri&amp;mode=update&amp;documentation_no={0}" />
        <asp:HyperLinkField Text="Delete" DataNavigateUrlFields="documentation_no" DataNavigateUrlFormatString="DataOperations_pri.aspx?lang=pri&amp;mode=delete&amp;documentation_no={0}" />
    </Columns>
</asp:GridView>
</form>
</body>
</html>
