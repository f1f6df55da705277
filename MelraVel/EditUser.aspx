<%@ Page AutoEventWireup="false" Inherits="MelraVel.EditUser" Title="Edit User" %>
<html>
<head runat="server"><title>Edit User</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2><asp:Label ID="lblTitle" runat="server" Text="Add User" /></h2>
  <asp:ValidationSummary ID="ctlValidationSummary" runat="server" />
  <dx:ASPxPageControl ID="ASPxPageControl1" runat="server" ActiveTabIndex="0">
    <TabPages>
      <dx:TabPage Text="General">
        <ContentCollection>
          <dx:ContentControl ID="tabGeneral" runat="server">
            <table>
              <tr><td>User ID</td><td><dx:ASPxLabel ID="ASPxlblUserID" runat="server" /></td></tr>
              <tr><td>Login</td><td><asp:TextBox ID="txtUserName" runat="server" />
                <asp:RequiredFieldValidator ID="rfvUserName" runat="server" ControlToValidate="txtUserName" ErrorMessage="A login is required." Text="*" />
                <asp:CustomValidator ID="cvalUserName" runat="server" ErrorMessage="This login already exists." Text="*" /></td></tr>
              <tr id="rowPassword" runat="server"><td>Password</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" />
                <asp:CustomValidator ID="cvalPasswordNotEmpty" runat="server" OnServerValidate="PasswordNotEmpty" ErrorMessage="A password is required." Text="*" /></td></tr>
              <tr id="rowPasswordConfirm" runat="server"><td>Confirm password</td><td><asp:TextBox ID="txtConfirmPassword" runat="server" TextMode="Password" />
                <asp:CustomValidator ID="cvalConfirmPasswordNotEmpty" runat="server" OnServerValidate="ConfirmPasswordNotEmpty" ErrorMessage="Please confirm the password." Text="*" />
                <asp:CompareValidator ID="valComparePasswords" runat="server" ControlToValidate="txtConfirmPassword" ControlToCompare="txtPassword" ErrorMessage="The passwords do not match." Text="*" /></td></tr>
              <tr><td>First name</td><td><asp:TextBox ID="txtFirstName" runat="server" /></td></tr>
              <tr><td>Last name</td><td><asp:TextBox ID="txtLastName" runat="server" /></td></tr>
              <tr><td>E-mail</td><td><asp:TextBox ID="txtEmail" runat="server" />
                <asp:RegularExpressionValidator ID="valEmail" runat="server" ControlToValidate="txtEmail" ValidationExpression="[^@\s]+@[^@\s]+\.[^@\s]+" ErrorMessage="The e-mail address is not valid." Text="*" /></td></tr>
              <tr><td>Windows user ID</td><td><asp:CheckBox ID="chkWindowsUserID" runat="server" AutoPostBack="true" /></td></tr>
              <tr><td>Active</td><td><asp:CheckBox ID="chkActive" runat="server" /></td></tr>
            </table>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Options">
        <ContentCollection>
          <dx:ContentControl ID="ContentControl1" runat="server">
            <table>
              <tr><td>Minimal home page</td><td><asp:DropDownList ID="ddlMinimalHomePage" runat="server">
                <asp:ListItem Text="Use global setting" Value="global" /><asp:ListItem Text="Yes" Value="yes" /><asp:ListItem Text="No" Value="no" /></asp:DropDownList></td></tr>
              <tr><td>Display favorites</td><td><asp:DropDownList ID="ddlDisplayFavorites" runat="server">
                <asp:ListItem Text="Use global setting" Value="global" /><asp:ListItem Text="Yes" Value="yes" /><asp:ListItem Text="No" Value="no" /></asp:DropDownList></td></tr>
              <tr><td>Encrypted user name</td><td><asp:Label ID="lblEncryptedUserName" runat="server" /></td></tr>
            </table>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="User ID Tokens">
        <ContentCollection>
          <dx:ContentControl ID="tabUserIDToken" runat="server">
            <table>
              <tr><td>@UserID2</td><td><asp:TextBox ID="txtUserID2" runat="server" /></td></tr>
              <tr><td>@UserID3</td><td><asp:TextBox ID="txtUserID3" runat="server" /></td></tr>
              <tr><td>@UserID4</td><td><asp:TextBox ID="txtUserID4" runat="server" /></td></tr>
              <tr><td>@UserID5</td><td><asp:TextBox ID="txtUserID5" runat="server" /></td></tr>
            </table>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Roles">
        <ContentCollection>
          <dx:ContentControl ID="tabRoles" runat="server">
            <scs:PickList ID="pickRoles" runat="server" />
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Folder and Document Security">
        <ContentCollection>
          <dx:ContentControl ID="tabUserSecurity" runat="server">
            <p><asp:CheckBox ID="chkSelectChildNodes" runat="server" Text="Select child nodes" /></p>
            <telerik:RadTreeView ID="RadTreeFolders" runat="server" CheckBoxes="true" />
            <p>Assigned:<br /><asp:ListBox ID="lstSecurityAssigned" runat="server" Rows="6" /></p>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Usage">
        <ContentCollection>
          <dx:ContentControl ID="tabUsage" runat="server">
            <p>Last logon: <asp:Label ID="lblLastLogon" runat="server" /> Logon count: <asp:Label ID="lblLogonCount" runat="server" /></p>
            <asp:ObjectDataSource ID="dataLastDocumentsRun" runat="server" TypeName="FenreNix.DocumentUsage" SelectMethod="GetLastDocumentsRun">
              <SelectParameters><asp:ControlParameter Name="userID" ControlID="ASPxlblUserID" PropertyName="Text" Type="Int32" DefaultValue="0" /></SelectParameters>
            </asp:ObjectDataSource>
            <h4>Last documents run</h4>
            <dx:ASPxGridView ID="gridLastDocumentsRun" runat="server" DataSourceID="dataLastDocumentsRun">
              <Columns>
                <dx:GridViewDataColumn FieldName="RunDate" Caption="Run" />
                <dx:GridViewDataColumn FieldName="Title" Caption="Title" />
                <dx:GridViewDataColumn FieldName="ReportType" Caption="Type" />
              </Columns>
            </dx:ASPxGridView>
            <asp:ObjectDataSource ID="dataTopDocuments" runat="server" TypeName="FenreNix.DocumentUsage" SelectMethod="GetDocumentsByUser">
              <SelectParameters><asp:ControlParameter Name="userID" ControlID="ASPxlblUserID" PropertyName="Text" Type="Int32" DefaultValue="0" /></SelectParameters>
            </asp:ObjectDataSource>
            <h4>Top documents</h4>
            <dx:ASPxGridView ID="gridTopDocuments" runat="server" DataSourceID="dataTopDocuments">
              <Columns>
                <dx:GridViewDataColumn FieldName="Title" Caption="Title" />
                <dx:GridViewDataColumn FieldName="ReportType" Caption="Type" />
                <dx:GridViewDataColumn FieldName="CountOfRunDate" Caption="Runs" />
                <dx:GridViewDataColumn FieldName="MaxOfRunDate" Caption="Last Run" />
              </Columns>
            </dx:ASPxGridView>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
    </TabPages>
  </dx:ASPxPageControl>
  <p><asp:Button ID="btnSave" runat="server" Text="Save" /> <asp:Button ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" /></p>
</form>
</body>
</html>
