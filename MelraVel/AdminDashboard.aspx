<%@ Page AutoEventWireup="false" Inherits="MelraVel.AdminDashboard" Title="Admin Dashboard" %>
<html>
<head runat="server"><title>Admin Dashboard</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Admin Dashboard</h2>
  <p><a href="AdministrationLinks.aspx">Administration</a></p>
  <table>
    <tr><td>Documents run today</td><td><dx:ASPxGaugeControl ID="gaugeReportsRun" runat="server" /></td></tr>
    <tr><td>Scheduled jobs run today</td><td><dx:ASPxGaugeControl ID="gaugeScheduledJobs" runat="server" /></td></tr>
  </table>
  <h3>Top documents</h3>
  <dx:ASPxGridView ID="gridDocuments" runat="server" KeyFieldName="DocumentID">
    <Columns>
      <dx:GridViewDataColumn FieldName="Title" Caption="Title" />
      <dx:GridViewDataColumn FieldName="ReportType" Caption="Type" />
      <dx:GridViewDataColumn FieldName="CountOfRunDate" Caption="Runs" />
      <dx:GridViewDataColumn FieldName="MaxOfRunDate" Caption="Last Run" />
      <dx:GridViewCommandColumn Name="Commands">
        <CustomButtons>
          <dx:GridViewCommandColumnCustomButton ID="btnGoTo" Text="Go to" />
          <dx:GridViewCommandColumnCustomButton ID="btnEditDoc" Text="Edit" />
        </CustomButtons>
      </dx:GridViewCommandColumn>
    </Columns>
  </dx:ASPxGridView>
  <h3>Jobs run today</h3>
  <asp:ObjectDataSource ID="dataJobsRunToday" runat="server" TypeName="FenreNix.ScheduleHistory" SelectMethod="GetScheduleJobsRunToday" />
  <dx:ASPxGridView ID="ASPxGridView2" runat="server" KeyFieldName="HistoryID" DataSourceID="dataJobsRunToday">
    <Columns>
      <dx:GridViewDataColumn FieldName="JobDescription" Caption="Job" />
      <dx:GridViewDataColumn FieldName="Status" Caption="Status" />
      <dx:GridViewDataColumn FieldName="StartTime" Caption="Start" />
      <dx:GridViewDataColumn FieldName="EndTime" Caption="End" />
    </Columns>
  </dx:ASPxGridView>
  <h3>Users</h3>
  <asp:HiddenField ID="hideCurrentUserID" runat="server" />
  <asp:ObjectDataSource ID="dataUsers" runat="server" TypeName="FenreNix.User" SelectMethod="GetAllUsers">
    <SelectParameters>
      <asp:ControlParameter Name="ID" ControlID="hideCurrentUserID" PropertyName="Value" Type="Int32" DefaultValue="0" />
    </SelectParameters>
  </asp:ObjectDataSource>
  <dx:ASPxGridView ID="gridUsers" runat="server" KeyFieldName="ID" DataSourceID="dataUsers">
    <Columns>
      <dx:GridViewDataColumn FieldName="UserLogin" Caption="Login" />
      <dx:GridViewDataColumn FieldName="FullName" Caption="Name" />
      <dx:GridViewDataColumn FieldName="LastLogon" Caption="Last Logon" />
      <dx:GridViewDataColumn FieldName="LogonCount" Caption="Logons" />
      <dx:GridViewCommandColumn Name="Commands">
        <CustomButtons><dx:GridViewCommandColumnCustomButton ID="btnEditUser" Text="Edit" /></CustomButtons>
      </dx:GridViewCommandColumn>
    </Columns>
  </dx:ASPxGridView>
  <h3>Logged in users</h3>
  <asp:ObjectDataSource ID="dataLoggedInUsers" runat="server" TypeName="FenreNix.LoggedInUsers" SelectMethod="GetLoggedInUsers" />
  <dx:ASPxGridView ID="ASPxGridView1" runat="server" KeyFieldName="SessionID" DataSourceID="dataLoggedInUsers">
    <Columns>
      <dx:GridViewDataColumn FieldName="UserID" Caption="User" />
      <dx:GridViewDataColumn FieldName="StartDate" Caption="Since" />
    </Columns>
  </dx:ASPxGridView>
</form>
</body>
</html>
