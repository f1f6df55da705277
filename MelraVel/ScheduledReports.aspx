<%@ Page AutoEventWireup="false" Inherits="MelraVel.ScheduledReports" Title="Scheduled Reports" %>
<html><head runat="server"><title>Scheduled Reports</title></head>
<body><form id="form1" runat="server">
  <h2>Scheduled Reports</h2>
  <p><a id="newScheduledDocument" runat="server" href="EditSchedule.aspx?Mode=A">New Scheduled Document</a>
    <asp:Button ID="btnGroups" runat="server" Text="Schedule Groups" />
    <dx:ASPxLabel ID="lblViews" runat="server" Text="Views:" />
    <asp:DropDownList ID="ddlViews" runat="server">
      <asp:ListItem Value="1" Text="Job Queue" />
      <asp:ListItem Value="2" Text="Why Jobs Failed" />
      <asp:ListItem Value="3" Text="Last Run of Jobs" />
      <asp:ListItem Value="4" Text="Schedule Log" />
    </asp:DropDownList>
    <asp:Button ID="btnOpenView" runat="server" Text="Open View" /></p>
  <dx:ASPxCallbackPanel ID="callbackPanel" runat="server">
    <dx:ASPxRoundPanel ID="panelGridLayouts" runat="server" HeaderText="Scheduled Document Views" ShowCollapseButton="true" Collapsed="true">
      <dx:PanelContent ID="PanelContent1" runat="server">
        <asp:ObjectDataSource ID="dataScheduleGridLayout" runat="server" TypeName="FenreNix.ScheduleLayout"
            SelectMethod="GetScheduleLayoutByUserID" InsertMethod="InsertScheduleLayout" UpdateMethod="UpdateScheduleLayout" DeleteMethod="DeleteScheduleLayoutByID">
          <SelectParameters><asp:SessionParameter Name="userID" SessionField="ScheduleLayoutUserID" Type="Int32" /></SelectParameters>
        </asp:ObjectDataSource>
        <dx:ASPxGridView ID="grdScheduleLayout" runat="server" KeyFieldName="ID" DataSourceID="dataScheduleGridLayout">
          <Columns>
            <dx:GridViewCommandColumn ShowSelectCheckbox="true" ShowEditButton="true" ShowDeleteButton="true" ShowNewButtonInHeader="true" />
            <dx:GridViewDataColumn FieldName="LayoutName" Caption="View" />
            <dx:GridViewDataColumn FieldName="Description" Caption="Description" />
            <dx:GridViewDataColumn FieldName="DefaultLayout" Caption="Default" />
          </Columns>
        </dx:ASPxGridView>
        <dx:ASPxButton ID="btnSaveGridLayout" runat="server" Text="Save Current Layout" />
      </dx:PanelContent>
    </dx:ASPxRoundPanel>
  </dx:ASPxCallbackPanel>
  <asp:Label ID="lblMessage" runat="server" />
  <asp:ObjectDataSource ID="dataScheduledJobs" runat="server" TypeName="FenreNix.ScheduleJob" SelectMethod="GetScheduleJobs" DeleteMethod="DeleteScheduleJobByID">
    <SelectParameters><asp:SessionParameter Name="userID" SessionField="UserID" Type="Int32" /></SelectParameters>
    <DeleteParameters><asp:Parameter Name="ID" Type="Int32" /></DeleteParameters>
  </asp:ObjectDataSource>
  <asp:ObjectDataSource ID="dataScheduleHistory" runat="server" TypeName="FenreNix.ScheduleHistory" SelectMethod="GetScheduleHistoryByJobID">
    <SelectParameters><asp:SessionParameter Name="jobID" SessionField="JobID" Type="Int32" /></SelectParameters>
  </asp:ObjectDataSource>
  <asp:ObjectDataSource ID="dataScheduleLog" runat="server" TypeName="FenreNix.ScheduleLog" SelectMethod="GetScheduleLogByHistoryID">
    <SelectParameters><asp:SessionParameter Name="historyID" SessionField="HistoryID" Type="String" /></SelectParameters>
  </asp:ObjectDataSource>
  <asp:ObjectDataSource ID="dataScheduleLogByJobID" runat="server" TypeName="FenreNix.ScheduleLog" SelectMethod="GetScheduleLogByJobID">
    <SelectParameters><asp:SessionParameter Name="jobID" SessionField="JobID" Type="Int32" /></SelectParameters>
  </asp:ObjectDataSource>
  <asp:ObjectDataSource ID="dataScheduleJob" runat="server" TypeName="FenreNix.ScheduleJob" SelectMethod="GetScheduleJobByID">
    <SelectParameters><asp:SessionParameter Name="jobID" SessionField="JobID" Type="Int32" /></SelectParameters>
  </asp:ObjectDataSource>
  <dx:ASPxGridView ID="gridScheduledJobs" runat="server" KeyFieldName="ID" DataSourceID="dataScheduledJobs">
    <Columns>
      <dx:GridViewCommandColumn Name="Run"><CustomButtons><dx:GridViewCommandColumnCustomButton ID="btnRun" Text="Run Now" /></CustomButtons></dx:GridViewCommandColumn>
      <dx:GridViewCommandColumn Name="Edit"><CustomButtons><dx:GridViewCommandColumnCustomButton ID="btnEdit" Text="Edit" /></CustomButtons></dx:GridViewCommandColumn>
      <dx:GridViewCommandColumn Name="Copy"><CustomButtons><dx:GridViewCommandColumnCustomButton ID="btnCopy" Text="Copy" /></CustomButtons></dx:GridViewCommandColumn>
      <dx:GridViewCommandColumn Name="Delete" ShowDeleteButton="true" />
      <dx:GridViewCommandColumn Name="History"><CustomButtons><dx:GridViewCommandColumnCustomButton ID="btnHistory" Text="History" /></CustomButtons></dx:GridViewCommandColumn>
      <dx:GridViewDataColumn FieldName="ID" Caption="Job" />
      <dx:GridViewDataColumn FieldName="JobDescription" Caption="Description" />
      <dx:GridViewDataColumn FieldName="ReportFrequency" Caption="Frequency" />
      <dx:GridViewDataColumn FieldName="NextRunDate" Caption="Next Run" />
      <dx:GridViewDataColumn FieldName="LastExecutionDateText" Caption="Last Run" />
      <dx:GridViewDataColumn FieldName="Active" Caption="Active" />
    </Columns>
    <SettingsPager PageSize="20" />
    <Templates><DetailRow>
      <dx:ASPxGridView ID="gridHistory" runat="server" KeyFieldName="HistoryID" DataSourceID="dataScheduleHistory" OnBeforePerformDataSelect="gridHistory_BeforePerformDataSelect">
        <Columns>
          <dx:GridViewDataColumn FieldName="StartTime" Caption="Started" />
          <dx:GridViewDataColumn FieldName="Status" Caption="Status" />
          <dx:GridViewDataColumn FieldName="FileName" Caption="File" />
        </Columns>
        <Templates><DetailRow>
          <dx:ASPxGridView ID="gridLog" runat="server" KeyFieldName="ID" DataSourceID="dataScheduleLog" OnBeforePerformDataSelect="gridLog_BeforePerformDataSelect">
            <Columns>
              <dx:GridViewDataColumn FieldName="ModifiedDate" Caption="Date" />
              <dx:GridViewDataColumn FieldName="Status" Caption="Status" />
              <dx:GridViewDataColumn FieldName="Notes" Caption="Notes" />
            </Columns>
          </dx:ASPxGridView>
        </DetailRow></Templates>
      </dx:ASPxGridView>
    </DetailRow></Templates>
  </dx:ASPxGridView>
  <dx:ASPxGridViewExporter ID="gridExport" runat="server" GridViewID="gridScheduledJobs" />
</form></body></html>
