<%@ Page AutoEventWireup="false" Inherits="MelraVel.EditRole" Title="Edit Role" %>
<html>
<head runat="server"><title>Edit Role</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2><asp:Label ID="lblTitle" runat="server" Text="Add Role" /></h2>
  <asp:ValidationSummary ID="ctlValidationSummary" runat="server" />
  <dx:ASPxPageControl ID="ASPxPageControl1" runat="server" ActiveTabIndex="0">
    <TabPages>
      <dx:TabPage Text="General">
        <ContentCollection>
          <dx:ContentControl ID="tabGeneral" runat="server">
            <table>
              <tr><td>Role ID</td><td><asp:Label ID="lblRoleID" runat="server" /></td></tr>
              <tr><td>Role</td><td><dx:ASPxTextBox ID="ASPxtxtRole" runat="server" />
                <asp:RequiredFieldValidator ID="ctlRoleRequired" runat="server" ControlToValidate="ASPxtxtRole" ErrorMessage="A role name is required." Text="*" />
                <asp:CustomValidator ID="ctlRoleIsUnique" runat="server" ControlToValidate="ASPxtxtRole" OnServerValidate="RoleIsUnique" ErrorMessage="This role already exists." Text="*" /></td></tr>
              <tr><td>Description</td><td><dx:ASPxMemo ID="ASPxmemoDescription" runat="server" /></td></tr>
              <tr><td>Super user</td><td><dx:ASPxCheckBox ID="ASPxchkSuperUser" runat="server" /></td></tr>
              <tr><td>Administrator</td><td><dx:ASPxCheckBox ID="ASPxchkAdmin" runat="server" /></td></tr>
              <tr><td>Publisher</td><td><dx:ASPxCheckBox ID="ASPxchkPublisher" runat="server" /></td></tr>
              <tr><td>Scheduler</td><td><dx:ASPxCheckBox ID="ASPxchkScheduler" runat="server" /></td></tr>
              <tr><td>Viewer</td><td><dx:ASPxCheckBox ID="ASPxchkViewer" runat="server" ClientEnabled="false" /></td></tr>
            </table>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Folder Security">
        <ContentCollection>
          <dx:ContentControl ID="ContentControl1" runat="server">
            <p><asp:CheckBox ID="chkSelectChildNodes" runat="server" Text="Select child nodes" /></p>
            <telerik:RadTreeView ID="RadTreeFolders" runat="server" CheckBoxes="true" />
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Members">
        <ContentCollection>
          <dx:ContentControl ID="tabUsers" runat="server">
            <table><tr>
              <td>Available<br /><dx:ASPxListBox ID="lbAvailable" runat="server" SelectionMode="Multiple" /></td>
              <td><dx:ASPxButton ID="btnMoveSelectedItemsToRight" runat="server" Text="&gt;" CausesValidation="false" /><br />
                <dx:ASPxButton ID="btnMoveAllItemsToRight" runat="server" Text="&gt;&gt;" CausesValidation="false" /><br />
                <dx:ASPxButton ID="btnMoveSelectedItemsToLeft" runat="server" Text="&lt;" CausesValidation="false" /><br />
                <dx:ASPxButton ID="btnMoveAllItemsToLeft" runat="server" Text="&lt;&lt;" CausesValidation="false" /></td>
              <td>Members<br /><dx:ASPxListBox ID="lbChoosen" runat="server" SelectionMode="Multiple" /></td>
            </tr></table>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Administered Roles and Users">
        <ContentCollection>
          <dx:ContentControl ID="tabAssigned" runat="server">
            <table><tr>
              <td>Roles<br /><dx:ASPxListBox ID="lbAssignedRolesAvailable" runat="server" SelectionMode="Multiple" /></td>
              <td><dx:ASPxButton ID="btnMoveAssignedRolesToRight" runat="server" Text="&gt;" CausesValidation="false" /><br />
                <dx:ASPxButton ID="btnMoveAllAssignedRolesToRight" runat="server" Text="&gt;&gt;" CausesValidation="false" /><br />
                <dx:ASPxButton ID="btnMoveAssignedRolesToLeft" runat="server" Text="&lt;" CausesValidation="false" /><br />
                <dx:ASPxButton ID="btnMoveAllAssignedRolesToLeft" runat="server" Text="&lt;&lt;" CausesValidation="false" /></td>
              <td>Administered roles<br /><dx:ASPxListBox ID="lbAssignedRolesSelected" runat="server" SelectionMode="Multiple" /></td>
            </tr><tr>
              <td>Users<br /><dx:ASPxListBox ID="lbAssignedUsersAvailable" runat="server" SelectionMode="Multiple" /></td>
              <td><dx:ASPxButton ID="btnMoveAssignedUsersToRight" runat="server" Text="&gt;" CausesValidation="false" /><br />
                <dx:ASPxButton ID="btnMoveAllAssignedUsersToRight" runat="server" Text="&gt;&gt;" CausesValidation="false" /><br />
                <dx:ASPxButton ID="btnMoveAssignedUsersToLeft" runat="server" Text="&lt;" CausesValidation="false" /><br />
                <dx:ASPxButton ID="btnMoveAllAssignedUsersToLeft" runat="server" Text="&lt;&lt;" CausesValidation="false" /></td>
              <td>Administered users<br /><dx:ASPxListBox ID="lbAssignedUsersSelected" runat="server" SelectionMode="Multiple" /></td>
            </tr></table>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Admin Menu">
        <ContentCollection>
          <dx:ContentControl ID="tabAdminRibbon" runat="server">
            <dx:ASPxCheckBoxList ID="chklstAdminRibbonDisplay" runat="server">
              <Items>
                <dx:ListEditItem Text="Admin Dashboard" Value="1" />
                <dx:ListEditItem Text="Scheduled Jobs" Value="2" />
                <dx:ListEditItem Text="Database Connections" Value="4" />
                <dx:ListEditItem Text="System Setup and Configuration" Value="8" />
                <dx:ListEditItem Text="Active Users" Value="16" />
                <dx:ListEditItem Text="Log Files" Value="32" />
                <dx:ListEditItem Text="About" Value="64" />
                <dx:ListEditItem Text="Row Level Security" Value="128" />
                <dx:ListEditItem Text="Trusted Systems" Value="256" />
                <dx:ListEditItem Text="Saved File Locations" Value="512" />
              </Items>
            </dx:ASPxCheckBoxList>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
    </TabPages>
  </dx:ASPxPageControl>
  <p><dx:ASPxButton ID="ASPxbtnSave" runat="server" Text="Save" /> <dx:ASPxButton ID="ASPxbtnCancel" runat="server" Text="Cancel" CausesValidation="false" /></p>
</form>
</body>
</html>
