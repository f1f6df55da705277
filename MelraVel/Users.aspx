<%@ Page AutoEventWireup="false" Inherits="MelraVel.Users" Title="Users" %>
<html>
<head runat="server"><title>Users</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Users</h2>
  <p><a href="EditUser.aspx?Mode=A">Add user</a> | <a href="EditRole.aspx?Mode=A">Add role</a> | <a href="AdministrationLinks.aspx">Administration</a></p>
  <asp:HiddenField ID="hideCurrentUserID" runat="server" />
  <asp:ObjectDataSource ID="dataUsers" runat="server" TypeName="FenreNix.User" SelectMethod="GetAllUsers">
    <SelectParameters>
      <asp:ControlParameter Name="ID" ControlID="hideCurrentUserID" PropertyName="Value" Type="Int32" DefaultValue="0" />
    </SelectParameters>
  </asp:ObjectDataSource>
  <dx:ASPxGridView ID="gridUsers" runat="server" KeyFieldName="ID" DataSourceID="dataUsers">
    <Columns>
      <dx:GridViewDataColumn FieldName="UserLogin" Caption="Login" />
      <dx:GridViewDataColumn FieldName="FirstName" Caption="First Name" />
      <dx:GridViewDataColumn FieldName="LastName" Caption="Last Name" />
      <dx:GridViewDataColumn FieldName="Email" Caption="E-mail" />
      <dx:GridViewDataColumn FieldName="Active" Caption="Active" />
      <dx:GridViewDataColumn FieldName="LastLogon" Caption="Last Logon" />
      <dx:GridViewCommandColumn Name="Commands">
        <CustomButtons>
          <dx:GridViewCommandColumnCustomButton ID="btnEditUser" Text="Edit" />
          <dx:GridViewCommandColumnCustomButton ID="btnCopy" Text="Copy" />
        </CustomButtons>
      </dx:GridViewCommandColumn>
    </Columns>
    <SettingsPager PageSize="0" />
  </dx:ASPxGridView>
</form>
</body>
</html>
