<%@ Page AutoEventWireup="false" Inherits="MelraVel.EditFolders" Title="Folder" %>
<html>
<head runat="server"><title>Folder</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lblValidationSummaryTop" runat="server" Visible="false" />
  <table>
    <tr><td>Folder ID</td><td><asp:Label ID="lblFolderID" runat="server" /></td></tr>
    <tr><td>Name</td><td><asp:TextBox ID="txtFolderName" runat="server" />
      <asp:RequiredFieldValidator ID="rfvFolderName" runat="server" ControlToValidate="txtFolderName" Display="Dynamic" ErrorMessage="* Folder name is required." /></td></tr>
    <tr><td>Description</td><td><asp:TextBox ID="txtFolderDescription" runat="server" TextMode="MultiLine" /></td></tr>
    <tr id="rowTree" runat="server"><td>Parent Folder</td><td><telerik:RadTreeView ID="RadTreeFolders" runat="server" CheckBoxes="true" /></td></tr>
    <tr><td colspan="2"><asp:Label ID="lblModified" runat="server" /></td></tr>
  </table>
  <p><asp:Button ID="btnSave" runat="server" Text="Save" /> <asp:Button ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" /></p>
  <asp:Label ID="lblValidationSummary" runat="server" Visible="false" />
</form>
</body>
</html>
