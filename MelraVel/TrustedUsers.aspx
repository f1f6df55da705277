<%@ Page AutoEventWireup="false" Inherits="MelraVel.TrustedUsers" Title="Trusted Users" %>
<html>
<head runat="server"><title>Trusted Users</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Trusted Users</h2>
  <table><tr><td id="ctlSystemName" runat="server"></td></tr></table>
  <p><asp:CheckBox ID="ctlUseReportingSystemId" runat="server" AutoPostBack="true" Text="Use the reporting user ID as the incoming user" /></p>
  <asp:DataGrid ID="grdTrustedUsers" runat="server" AutoGenerateColumns="false" DataKeyField="ID" ShowFooter="true">
    <Columns>
      <asp:TemplateColumn HeaderText="Incoming User">
        <ItemTemplate><%# Eval("TrustedSystemUserID") %></ItemTemplate>
        <EditItemTemplate><asp:TextBox ID="txtIncomingUser" runat="server" Text='<%# Eval("TrustedSystemUserID") %>' /></EditItemTemplate>
        <FooterTemplate>
          <asp:TextBox ID="txtAddIncomingUser" runat="server" Visible='<%# GetIncomingUserIsVisible() %>' Enabled='<%# GetIncomingUserIsEnabled() %>' />
          <asp:CustomValidator ID="valIncomingUserIsNotEmpty" runat="server" OnServerValidate="IncomingUserIsNotEmpty" ErrorMessage="Enter the incoming user." />
          <asp:CustomValidator ID="valTrustedUserIsUnique" runat="server" OnServerValidate="TrustedUserIsUnique" ErrorMessage="This user is already mapped." />
        </FooterTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Reporting User">
        <ItemTemplate><%# Eval("DorvenoUserLogin") %></ItemTemplate>
        <EditItemTemplate><asp:DropDownList ID="ddlUserIdList" runat="server" DataSource='<%# GetRSUsers() %>' DataTextField="UserLogin" DataValueField="ID" SelectedIndex='<%# GetSelectedIndex((int)Eval("DorvenoUserID")) %>' /></EditItemTemplate>
        <FooterTemplate><asp:DropDownList ID="ddlAddUserIdList" runat="server" DataSource='<%# GetRSUsers() %>' DataTextField="UserLogin" DataValueField="ID" /></FooterTemplate>
      </asp:TemplateColumn>
      <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      <asp:TemplateColumn>
        <FooterTemplate><asp:LinkButton ID="btnAddTrustedUser" runat="server" CommandName="DoTrustedUserInsert" Text="Add" /></FooterTemplate>
      </asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <p><dx:ASPxButton ID="ASPxBtnClose" runat="server" Text="Close" CausesValidation="false" /></p>
</form>
</body>
</html>
