<%@ Page AutoEventWireup="false" Inherits="MelraVel.ScheduleLog" Title="Schedule Log" %>
<html><head runat="server"><title>Schedule Log</title></head>
<body><form id="form1" runat="server">
  <h2>Schedule Log</h2>
  <asp:DropDownList ID="ddlViews" runat="server">
    <asp:ListItem Value="1" Text="Job Queue" />
    <asp:ListItem Value="2" Text="Why Jobs Failed" />
    <asp:ListItem Value="3" Text="Last Run of Jobs" />
  </asp:DropDownList>
  <dx:ASPxButton ID="btnOpenView" runat="server" Text="Open View" />
  <dx:ASPxButton ID="btnReturnTop" runat="server" Text="Return" />
  <p>Delete log entries before <dx:ASPxDateEdit ID="dateDelete" runat="server" /> <dx:ASPxButton ID="btnDelete" runat="server" Text="Delete" /></p>
  <asp:ObjectDataSource ID="dataScheduleLog" runat="server" TypeName="FenreNix.ScheduleLog" SelectMethod="GetScheduleLog" />
  <dx:ASPxGridView ID="ASPxGridView1" runat="server" KeyFieldName="ID" DataSourceID="dataScheduleLog">
    <Columns>
      <dx:GridViewDataColumn FieldName="ModifiedDate" Caption="Date" />
      <dx:GridViewDataColumn FieldName="JobID" Caption="Job" />
      <dx:GridViewDataColumn FieldName="Status" Caption="Status" />
      <dx:GridViewDataColumn FieldName="Notes" Caption="Notes" />
    </Columns>
    <SettingsPager PageSize="50" />
  </dx:ASPxGridView>
  <dx:ASPxButton ID="btnReturnBottom" runat="server" Text="Return" />
</form></body></html>
