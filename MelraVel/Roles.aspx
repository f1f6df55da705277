<%@ Page Title="Roles" %>
<html>
<head runat="server"><title>Roles</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Roles</h2>
  <p><a href="EditRole.aspx?Mode=A">Add role</a> | <a href="AdministrationLinks.aspx">Administration</a></p>
  <asp:ObjectDataSource ID="dataRoles" runat="server" TypeName="FenreNix.SecurityRole" SelectMethod="GetSecurityRoles">
    <SelectParameters><asp:Parameter Name="ID" Type="Int32" DefaultValue="0" /></SelectParameters>
  </asp:ObjectDataSource>
  <asp:GridView ID="gridRoles" runat="server" DataSourceID="dataRoles" AutoGenerateColumns="false">
    <Columns>
      <asp:HyperLinkField HeaderText="Role" DataTextField="Role" DataNavigateUrlFields="ID" DataNavigateUrlFormatString="EditRole.aspx?Role={0}" />
      <asp:BoundField DataField="Description" HeaderText="Description" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
