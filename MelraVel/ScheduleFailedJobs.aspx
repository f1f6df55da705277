<%@ Page AutoEventWireup="false" Inherits="MelraVel.ScheduleFailedJobs" Title="Failed Jobs" %>
<html><head runat="server"><title>Failed Jobs</title></head>
<body><form id="form1" runat="server">
  <h2>Why Jobs Failed</h2>
  <asp:DropDownList ID="ddlViews" runat="server">
    <asp:ListItem Value="1" Text="Job Queue" />
    <asp:ListItem Value="2" Text="Last Run of Jobs" />
  </asp:DropDownList>
  <dx:ASPxButton ID="btnOpenView" runat="server" Text="Open View" />
  <dx:ASPxButton ID="btnReturnTop" runat="server" Text="Return" />
  <asp:ObjectDataSource ID="ObjectDataSource1" runat="server" TypeName="FenreNix.ScheduleHistory" SelectMethod="GetFailedScheduleHistory" />
  <dx:ASPxGridView ID="grdFailedJobs" runat="server" KeyFieldName="HistoryID" DataSourceID="ObjectDataSource1">
    <Columns>
      <dx:GridViewDataColumn FieldName="JobID" Caption="Job" />
      <dx:GridViewDataColumn FieldName="JobDescription" Caption="Description" />
      <dx:GridViewDataColumn FieldName="StartTime" Caption="Started" />
      <dx:GridViewDataColumn FieldName="Status" Caption="Status" />
      <dx:GridViewDataColumn FieldName="JobMessage" Caption="Message" />
    </Columns>
    <SettingsPager PageSize="20" />
  </dx:ASPxGridView>
  <dx:ASPxButton ID="btnReturnBottom" runat="server" Text="Return" />
</form></body></html>
