<%@ Page Language="VB" AutoEventWireup="false" %>
<%-- Where the sign-in lands when Mono's forms authentication passes over the defaultUrl of web.config. --%>
<% Response.Redirect("SearchAttributes_pri.aspx?lang=pri") %>
