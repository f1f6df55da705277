<%@ Page AutoEventWireup="false" Inherits="MelraVel.AdministrationLinks" Title="Administration" %>
<html>
<head runat="server"><title>Administration</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Administration</h2>
  <p><asp:Label ID="Label2" runat="server" Text="Administration of " /><asp:Label ID="lblProductName" runat="server" /></p>
  <ul>
    <li><a href="AdminDashboard.aspx">Admin Dashboard</a></li>
    <li><a href="Users.aspx">Users</a> (<a href="EditUser.aspx?Mode=A">add a user</a>)</li>
    <li><a href="EditRole.aspx?Mode=A">Add a role</a></li>
    <li><a href="Connections.aspx">Database Connections</a></li>
    <li><a href="EditReportConstants.aspx">System Setup and Configuration</a></li>
    <li><a href="EditRowLevelSecurity.aspx?Mode=A">Row Level Security</a></li>
    <li><a href="TrustedSystems.aspx">Trusted Systems</a></li>
    <li><a href="TraceLogs.aspx">Log Files</a></li>
    <li><a href="ExportFolders.aspx">Saved File Locations</a></li>
  </ul>
  <p><asp:Label ID="Label3" runat="server" Text="Roles:" /></p>
  <asp:ObjectDataSource ID="dataRoles" runat="server" TypeName="FenreNix.SecurityRole" SelectMethod="GetSecurityRoles">
    <SelectParameters><asp:Parameter Name="ID" Type="Int32" DefaultValue="0" /></SelectParameters>
  </asp:ObjectDataSource>
  <asp:Repeater ID="repRoles" runat="server" DataSourceID="dataRoles">
    <HeaderTemplate><ul></HeaderTemplate>
    <ItemTemplate><li><a href="EditRole.aspx?Role=<%# Eval("ID") %>"><%# Eval("Role") %></a></li></ItemTemplate>
    <FooterTemplate></ul></FooterTemplate>
  </asp:Repeater>
</form>
</body>
</html>
