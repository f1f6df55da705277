<%@ Page AutoEventWireup="false" Inherits="MelraVel.ScheduleHistory" Title="Schedule History" %>
<html><head runat="server"><title>Schedule History</title></head>
<body><form id="form1" runat="server">
  <h2>Schedule History</h2>
  <table><tr><td id="ctlFolder" runat="server"></td></tr><tr><td id="ctlReport" runat="server"></td></tr></table>
  <asp:ObjectDataSource ID="dataScheduleHistory" runat="server" TypeName="FenreNix.ScheduleHistory"
      SelectMethod="GetScheduleHistoryByJobID" DeleteMethod="DeleteScheduleHistoryByHistoryID">
    <SelectParameters><asp:QueryStringParameter Name="jobID" QueryStringField="JobId" Type="Int32" /></SelectParameters>
    <DeleteParameters><asp:Parameter Name="historyID" Type="String" /></DeleteParameters>
  </asp:ObjectDataSource>
  <dx:ASPxGridView ID="gridHistory" runat="server" KeyFieldName="HistoryID" DataSourceID="dataScheduleHistory">
    <Columns>
      <dx:GridViewCommandColumn ShowSelectCheckbox="true" ShowDeleteButton="true" />
      <dx:GridViewDataColumn FieldName="StartTime" Caption="Started" />
      <dx:GridViewDataColumn FieldName="EndTime" Caption="Ended" />
      <dx:GridViewDataColumn FieldName="ExecutionTime" Caption="Execution Time" />
      <dx:GridViewDataColumn FieldName="Status" Caption="Status" />
      <dx:GridViewDataColumn FieldName="FileName" Caption="File" />
      <dx:GridViewDataColumn FieldName="EmailedTo" Caption="Emailed To" />
    </Columns>
    <SettingsPager PageSize="20" />
  </dx:ASPxGridView>
  <asp:Repeater ID="rptRuns" runat="server" DataSourceID="dataScheduleHistory">
    <ItemTemplate><div><%# Eval("StartTime") %> <%# Eval("Status") %>:
      <a href="ScheduledError.aspx?ID=<%# Eval("HistoryID") %>">Message</a>
      <a href="Scheduler.aspx?JobID=<%# Eval("JobID") %>">Run Again</a></div></ItemTemplate>
  </asp:Repeater>
  <dx:ASPxButton ID="ASPxDeleteRows" runat="server" Text="Delete Selected" />
  <dx:ASPxButton ID="ASPxDeleteAll" runat="server" Text="Delete All" />
  <dx:ASPxButton ID="ASPxCleanHistory" runat="server" Text="Clean History" />
  <dx:ASPxButton ID="ASPxReturn" runat="server" Text="Return" />
</form></body></html>
