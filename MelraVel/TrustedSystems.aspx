<%@ Page AutoEventWireup="false" Inherits="MelraVel.TrustedSystems" Title="Trusted Systems" %>
<html>
<head runat="server"><title>Trusted Systems</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Trusted Systems</h2>
  <p><a href="AdministrationLinks.aspx">Administration</a></p>
  <asp:ObjectDataSource ID="dataTrustedSystems" runat="server" TypeName="FenreNix.TrustedSystems"
      SelectMethod="GetTrustedSystems" InsertMethod="InsertTrustedSystem" UpdateMethod="UpdateTrustedSystem" DeleteMethod="DeleteTrustedSystemBySystemName" />
  <asp:ObjectDataSource ID="dataTrustedUsers" runat="server" TypeName="FenreNix.TrustedUsers" SelectMethod="GetTrustedUsers">
    <SelectParameters><asp:SessionParameter Name="systemName" SessionField="SystemName" Type="String" /></SelectParameters>
  </asp:ObjectDataSource>
  <asp:ObjectDataSource ID="dataUsers" runat="server" TypeName="FenreNix.User" SelectMethod="GetAllUsers">
    <SelectParameters><asp:Parameter Name="ID" Type="Int32" DefaultValue="0" /></SelectParameters>
  </asp:ObjectDataSource>
  <dx:ASPxGridView ID="grdTrustedSystems" runat="server" KeyFieldName="SystemName" DataSourceID="dataTrustedSystems">
    <Columns>
      <dx:GridViewDataColumn FieldName="SystemName" Caption="System Name" />
      <dx:GridViewDataColumn FieldName="ReturnURL" Caption="Return URL" />
      <dx:GridViewCommandColumn Name="Commands" ShowNewButtonInHeader="true" ShowEditButton="true" ShowDeleteButton="true" />
    </Columns>
    <Templates>
      <DetailRow>
        <dx:ASPxGridView ID="grdTrustedUsers" runat="server" KeyFieldName="ID" DataSourceID="dataTrustedUsers"
            OnBeforePerformDataSelect="grdTrustedUsers_BeforePerformDataSelect">
          <Columns>
            <dx:GridViewDataColumn FieldName="TrustedSystemUserID" Caption="Incoming User" />
            <dx:GridViewDataColumn FieldName="DorvenoUserLogin" Caption="Reporting User" />
          </Columns>
        </dx:ASPxGridView>
      </DetailRow>
    </Templates>
  </dx:ASPxGridView>
  <p>Map users of a system:</p>
  <asp:Repeater ID="repSystems" runat="server" DataSourceID="dataTrustedSystems">
    <ItemTemplate><a href="<%# Eval("TrustedUsersHref") %>"><%# Eval("SystemName") %></a><br /></ItemTemplate>
  </asp:Repeater>
</form>
</body>
</html>
