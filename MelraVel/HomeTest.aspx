<%@ Page AutoEventWireup="false" Inherits="MelraVel.HomeTest" %>
<html><head><title>Navigation</title></head>
<body><form id="form1" runat="server">
  <asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="/rsNav/*" />
  <dx:ASPxTreeView ID="rsTreeNav" runat="server" />
</form></body></html>
