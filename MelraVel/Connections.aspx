<%@ Page AutoEventWireup="false" Inherits="MelraVel.Connections" Title="Database Connections" %>
<html>
<head runat="server"><title>Database Connections</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Database Connections</h2>
  <p><a href="EditConnection.aspx?Mode=A">Add connection</a> | <a href="AdministrationLinks.aspx">Administration</a></p>
  <asp:HiddenField ID="hideCurrentUserID" runat="server" />
  <asp:ObjectDataSource ID="dataConnections" runat="server" TypeName="FenreNix.DataConnection"
      SelectMethod="GetDatabaseConnections" DeleteMethod="DeleteDatabaseConnectionByID">
    <SelectParameters>
      <asp:ControlParameter Name="userID" ControlID="hideCurrentUserID" PropertyName="Value" Type="Int32" DefaultValue="0" />
    </SelectParameters>
    <DeleteParameters><asp:Parameter Name="ID" Type="Int32" /></DeleteParameters>
  </asp:ObjectDataSource>
  <asp:ObjectDataSource ID="dataReports" runat="server" TypeName="FenreNix.ReportDatabaseConnection" SelectMethod="GetReportDBConnectionByConnectionID">
    <SelectParameters><asp:SessionParameter Name="connectionID" SessionField="ConnectionID" Type="Int32" DefaultValue="0" /></SelectParameters>
  </asp:ObjectDataSource>
  <dx:ASPxGridView ID="gridConnections" runat="server" KeyFieldName="ID" DataSourceID="dataConnections">
    <Columns>
      <dx:GridViewDataColumn FieldName="ConnectionType" Caption="Type" />
      <dx:GridViewDataColumn FieldName="ServerName" Caption="Server" />
      <dx:GridViewDataColumn FieldName="DatabaseName" Caption="Database" />
      <dx:GridViewDataColumn FieldName="UserID" Caption="User" />
      <dx:GridViewDataColumn FieldName="DatabaseType" Caption="Data Source" />
      <dx:GridViewCommandColumn Name="Commands" ShowDeleteButton="true">
        <CustomButtons><dx:GridViewCommandColumnCustomButton ID="btnEdit" Text="Edit" /></CustomButtons>
      </dx:GridViewCommandColumn>
    </Columns>
    <SettingsPager PageSize="0" />
    <Templates>
      <DetailRow>
        <dx:ASPxGridView ID="grdReports" runat="server" KeyFieldName="ReportID" DataSourceID="dataReports"
            OnBeforePerformDataSelect="grdReports_BeforePerformDataSelect" OnCustomButtonCallback="grdReports_CustomButtonCallback">
          <Columns>
            <dx:GridViewDataColumn FieldName="ReportTitle" Caption="Report" />
            <dx:GridViewDataColumn FieldName="ConnectionIndex" Caption="Index" />
            <dx:GridViewCommandColumn Name="Commands">
              <CustomButtons><dx:GridViewCommandColumnCustomButton ID="btnGoTo" Text="Go to" /></CustomButtons>
            </dx:GridViewCommandColumn>
          </Columns>
        </dx:ASPxGridView>
      </DetailRow>
    </Templates>
  </dx:ASPxGridView>
</form>
</body>
</html>
