<%@ Page AutoEventWireup="false" Inherits="MelraVel.ScheduleGroups" Title="Schedule Groups" %>
<html><head runat="server"><title>Schedule Groups</title></head>
<body><form id="form1" runat="server">
  <h2>Schedule Groups</h2>
  <p><a href="EditScheduleGroup.aspx?Mode=A">New Group</a></p>
  <dx:ASPxLabel ID="lblGroupSubmitted" runat="server" Text="The group has been run." Visible="false" />
  <asp:ObjectDataSource ID="dataScheduledGroups" runat="server" TypeName="FenreNix.ScheduleGroup" SelectMethod="GetScheduleGroups" />
  <dx:ASPxGridView ID="gridScheduledGroups" runat="server" KeyFieldName="ID" DataSourceID="dataScheduledGroups">
    <Columns>
      <dx:GridViewCommandColumn>
        <CustomButtons>
          <dx:GridViewCommandColumnCustomButton ID="btnRun" Text="Run Now" />
          <dx:GridViewCommandColumnCustomButton ID="btnEdit" Text="Edit" />
        </CustomButtons>
      </dx:GridViewCommandColumn>
      <dx:GridViewDataColumn FieldName="ID" Caption="Group" />
      <dx:GridViewDataColumn FieldName="GroupDescription" Caption="Description" />
      <dx:GridViewDataColumn FieldName="GroupFrequency" Caption="Frequency" />
      <dx:GridViewDataColumn FieldName="NextRunDate" Caption="Next Run" />
    </Columns>
  </dx:ASPxGridView>
  <dx:ASPxButton ID="btnReturn" runat="server" Text="Return" />
</form></body></html>
