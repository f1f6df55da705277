<%@ Page AutoEventWireup="false" Inherits="MelraVel.ScheduleJobQueue" Title="Job Queue" %>
<html><head runat="server"><title>Job Queue</title></head>
<body><form id="form1" runat="server">
  <h2>Job Queue</h2>
  <asp:DropDownList ID="ddlViews" runat="server">
    <asp:ListItem Value="1" Text="Why Jobs Failed" />
    <asp:ListItem Value="2" Text="Last Run of Jobs" />
    <asp:ListItem Value="3" Text="Schedule Log" />
  </asp:DropDownList>
  <dx:ASPxButton ID="btnOpenView" runat="server" Text="Open View" />
  <dx:ASPxButton ID="btnReturnTop" runat="server" Text="Return" />
  <asp:ObjectDataSource ID="dataQueuedReports" runat="server" TypeName="FenreNix.ScheduleHistory" SelectMethod="GetScheduleJobQueue" />
  <dx:ASPxGridView ID="ASPxGridView1" runat="server" KeyFieldName="HistoryID" DataSourceID="dataQueuedReports">
    <Columns>
      <dx:GridViewDataColumn FieldName="JobID" Caption="Job" />
      <dx:GridViewDataColumn FieldName="JobDescription" Caption="Description" />
      <dx:GridViewDataColumn FieldName="Status" Caption="Status" />
      <dx:GridViewDataColumn FieldName="ScheduledStartTime" Caption="Scheduled Start" />
      <dx:GridViewDataColumn FieldName="FileType" Caption="Type" />
    </Columns>
    <SettingsPager PageSize="20" />
  </dx:ASPxGridView>
  <dx:ASPxButton ID="btnReturnBottom" runat="server" Text="Return" />
</form></body></html>
