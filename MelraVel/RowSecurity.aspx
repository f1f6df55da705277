<%@ Page Title="Row Level Security" %>
<html>
<head runat="server"><title>Row Level Security</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Row Level Security</h2>
  <p><a href="EditRowLevelSecurity.aspx?Mode=A">Add rule</a> | <a href="AdministrationLinks.aspx">Administration</a></p>
  <asp:ObjectDataSource ID="dataRowSecurity" runat="server" TypeName="FenreNix.RowSecurity" SelectMethod="GetRowSecurity" />
  <asp:GridView ID="gridRowSecurity" runat="server" DataSourceID="dataRowSecurity" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundField DataField="Role" HeaderText="Role" />
      <asp:BoundField DataField="Folder" HeaderText="Folder" />
      <asp:BoundField DataField="Table" HeaderText="Table" />
      <asp:BoundField DataField="Column" HeaderText="Column" />
      <asp:BoundField DataField="RowOperator" HeaderText="Operator" />
      <asp:BoundField DataField="Value" HeaderText="Value" />
      <asp:HyperLinkField Text="Edit" DataNavigateUrlFields="ID" DataNavigateUrlFormatString="EditRowLevelSecurity.aspx?RSRowId={0}" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
