<%@ Page AutoEventWireup="false" Inherits="MelraVel.EditRowLevelSecurity" Title="Row Level Security" %>
<html>
<head runat="server"><title>Row Level Security</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Row Level Security Rule</h2>
  <p><a href="EditRowLevelSecurity.aspx?Mode=A">Add rule</a> | <a href="AdministrationLinks.aspx">Administration</a></p>
  <dx:ASPxValidationSummary ID="ASPxValidationSummary1" runat="server" />
  <asp:ObjectDataSource ID="dataRoles" runat="server" TypeName="FenreNix.SecurityRole" SelectMethod="GetSecurityRoles">
    <SelectParameters><asp:Parameter Name="ID" Type="Int32" DefaultValue="0" /></SelectParameters>
  </asp:ObjectDataSource>
  <table>
    <tr><td>Role</td><td><asp:DropDownList ID="ddlRoleList" runat="server" AutoPostBack="true" DataTextField="Role" DataValueField="ID" /></td></tr>
    <tr><td>Folder</td><td><asp:DropDownList ID="ddlFolderList" runat="server" DataTextField="FolderName" DataValueField="ID" /></td></tr>
    <tr><td>Database table</td><td><dx:ASPxTextBox ID="txtDatabaseTable" runat="server" /></td></tr>
    <tr><td>Database column</td><td><dx:ASPxTextBox ID="txtDatabaseColumn" runat="server" /></td></tr>
    <tr><td>Operator</td><td><asp:DropDownList ID="ddlOperator" runat="server" DataTextField="Operator" DataValueField="Operator" /></td></tr>
    <tr><td>Value</td><td>
      <asp:RadioButton ID="optUserEntered" runat="server" GroupName="ValueType" Text="Entered value" Checked="true" AutoPostBack="true" />
      <asp:RadioButton ID="optUserID" runat="server" GroupName="ValueType" Text="User ID token" AutoPostBack="true" /><br />
      <asp:TextBox ID="txtSelectionValue" runat="server" />
      <asp:RequiredFieldValidator ID="rfvSelectionValue" runat="server" ControlToValidate="txtSelectionValue" ErrorMessage="A value is required." Text="*" />
      <asp:DropDownList ID="ddlUserID" runat="server">
        <asp:ListItem Text="Login" Value="@UserID" />
        <asp:ListItem Text="User ID 2" Value="@UserID2" />
        <asp:ListItem Text="User ID 3" Value="@UserID3" />
        <asp:ListItem Text="User ID 4" Value="@UserID4" />
        <asp:ListItem Text="User ID 5" Value="@UserID5" />
      </asp:DropDownList></td></tr>
  </table>
  <p><dx:ASPxButton ID="dxbtnSave" runat="server" Text="Save" /> <dx:ASPxButton ID="dxbtnCancel" runat="server" Text="Cancel" CausesValidation="false" /></p>
  <h3>Rules</h3>
  <asp:ObjectDataSource ID="dataRowSecurity" runat="server" TypeName="FenreNix.RowSecurity" SelectMethod="GetRowSecurity" DeleteMethod="DeleteRowSecurityByID">
    <DeleteParameters><asp:Parameter Name="ID" Type="Int32" /></DeleteParameters>
  </asp:ObjectDataSource>
  <asp:GridView ID="gridRowSecurity" runat="server" DataSourceID="dataRowSecurity" DataKeyNames="ID" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundField DataField="Role" HeaderText="Role" />
      <asp:BoundField DataField="Folder" HeaderText="Folder" />
      <asp:BoundField DataField="Table" HeaderText="Table" />
      <asp:BoundField DataField="Column" HeaderText="Column" />
      <asp:BoundField DataField="RowOperator" HeaderText="Operator" />
      <asp:BoundField DataField="Value" HeaderText="Value" />
      <asp:HyperLinkField Text="Edit" DataNavigateUrlFields="ID" DataNavigateUrlFormatString="EditRowLevelSecurity.aspx?RSRowId={0}" />
      <asp:CommandField ShowDeleteButton="true" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
