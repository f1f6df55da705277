<%@ Page AutoEventWireup="false" Inherits="MelraVel.PrintExport" Title="Print and Export Restrictions" %>
<html>
<head id="Head1" runat="server"><title>Print and Export Restrictions</title></head>
<body>
<form id="form1" runat="server">
  <h2>Print and Export Restrictions</h2>
  <asp:DataGrid ID="grdPrintExport" runat="server" AutoGenerateColumns="false" DataKeyField="RestrictedId">
    <Columns>
      <asp:BoundColumn DataField="FolderName" HeaderText="Folder" />
      <asp:BoundColumn DataField="UserLogin" HeaderText="User" />
      <asp:BoundColumn DataField="Report" HeaderText="Report" />
      <asp:BoundColumn DataField="EnablePrintingString" HeaderText="Printing" />
      <asp:BoundColumn DataField="EnableExportString" HeaderText="Export" />
      <asp:HyperLinkColumn DataNavigateUrlField="EditHref" Text="Edit" />
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </asp:DataGrid>
  <asp:Button ID="btnOK" runat="server" Text="OK" />
</form>
</body>
</html>
