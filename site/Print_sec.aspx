<%@ Page Language="VB" AutoEventWireup="false" Inherits="Print" %>
<html>
<head><title>Service-level documentation: print</title></head>
<body style="background-color:<%= background %>; color:<%= font %>">
<form id="form1" runat="server">
<div style="background-color:<%= hf_background %>; color:<%= hf_font %>; border-bottom:2px solid <%= line %>">
    <asp:ImageButton ID="btnPri" runat="server" AlternateText="Primary language" OnClick="btnPri_Click" />
    <asp:ImageButton ID="btnSec" runat="server" AlternateText="Secondary language" OnClick="btnSec_Click" />
</div>
<asp:AccessDataSource ID="dssvc_system_documentation" runat="server" DataFile="~/App_Data/cyvelix.mdb" />
<asp:GridView ID="gvsvc_system_documentation" runat="server" DataSourceID="dssvc_system_documentation" />
</form>
</body>
</html>
