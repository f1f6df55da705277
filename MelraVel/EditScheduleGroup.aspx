<%@ Page AutoEventWireup="false" Inherits="MelraVel.EditScheduleGroup" Title="Edit Schedule Group" ValidateRequest="false" %>
<html><head runat="server"><title>Edit Schedule Group</title></head>
<body><form id="form1" runat="server">
  <h2>Schedule Group</h2>
  <dx:ASPxPageControl ID="ASPxPageControl1" runat="server" ActiveTabIndex="0">
    <TabPages>
      <dx:TabPage Text="Group"><ContentCollection><dx:ContentControl ID="tabDocument" runat="server">
        <table>
          <tr id="GroupIDRow" runat="server"><td>Group ID</td><td><dx:ASPxLabel ID="lblGroupID" runat="server" Text="0" /></td></tr>
          <tr id="GroupDescriptionRow" runat="server"><td>Description</td><td><dx:ASPxTextBox ID="txtGroupDescription" runat="server" /></td></tr>
          <tr><td>Run as role</td><td><dx:ASPxComboBox ID="ASPxcboRoleList" runat="server" TextField="Role" ValueField="ID" />
            <dx:ASPxCheckBox ID="ASPxchkUseEachUserInRole" runat="server" Text="Run for each user in the role" /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>
      <dx:TabPage Text="Schedule"><ContentCollection><dx:ContentControl ID="tabSchedule" runat="server">
        Frequency
        <dx:ASPxComboBox ID="ASPxcboFrequency" runat="server">
          <Items>
            <dx:ListEditItem Value="3" Text="One Time" /><dx:ListEditItem Value="2" Text="Hourly" /><dx:ListEditItem Value="1" Text="Daily" Selected="true" />
            <dx:ListEditItem Value="4" Text="Weekly" /><dx:ListEditItem Value="5" Text="Monthly" /><dx:ListEditItem Value="6" Text="Quarterly" />
            <dx:ListEditItem Value="7" Text="Yearly" />
          </Items>
        </dx:ASPxComboBox>
        <div id="ctlMonthOptions" runat="server"><table>
          <tr id="rowDay" runat="server"><td><dx:ASPxRadioButton ID="ASPxrdoSpecificDay" runat="server" GroupName="MonthlyType" Text="Day" Checked="true" /></td><td>
            <dx:ASPxComboBox ID="ASPxcboDay" runat="server">
              <Items>
                <dx:ListEditItem Value="1" Text="1" Selected="true" /><dx:ListEditItem Value="2" Text="2" /><dx:ListEditItem Value="3" Text="3" /><dx:ListEditItem Value="4" Text="4" />
                <dx:ListEditItem Value="5" Text="5" /><dx:ListEditItem Value="6" Text="6" /><dx:ListEditItem Value="7" Text="7" /><dx:ListEditItem Value="8" Text="8" />
                <dx:ListEditItem Value="9" Text="9" /><dx:ListEditItem Value="10" Text="10" /><dx:ListEditItem Value="11" Text="11" /><dx:ListEditItem Value="12" Text="12" />
                <dx:ListEditItem Value="13" Text="13" /><dx:ListEditItem Value="14" Text="14" /><dx:ListEditItem Value="15" Text="15" /><dx:ListEditItem Value="16" Text="16" />
                <dx:ListEditItem Value="17" Text="17" /><dx:ListEditItem Value="18" Text="18" /><dx:ListEditItem Value="19" Text="19" /><dx:ListEditItem Value="20" Text="20" />
                <dx:ListEditItem Value="21" Text="21" /><dx:ListEditItem Value="22" Text="22" /><dx:ListEditItem Value="23" Text="23" /><dx:ListEditItem Value="24" Text="24" />
                <dx:ListEditItem Value="25" Text="25" /><dx:ListEditItem Value="26" Text="26" /><dx:ListEditItem Value="27" Text="27" /><dx:ListEditItem Value="28" Text="28" />
                <dx:ListEditItem Value="29" Text="29" /><dx:ListEditItem Value="30" Text="30" /><dx:ListEditItem Value="31" Text="31" />
              </Items>
            </dx:ASPxComboBox> of the month</td></tr>
          <tr id="rowFirstLast" runat="server"><td><dx:ASPxRadioButton ID="ASPxrdoVariable" runat="server" GroupName="MonthlyType" Text="The" /></td><td>
            <dx:ASPxComboBox ID="ASPxcboVariableInterval" runat="server">
              <Items><dx:ListEditItem Value="0" Text="First" Selected="true" /><dx:ListEditItem Value="1" Text="Last" /></Items>
            </dx:ASPxComboBox>
            <dx:ASPxComboBox ID="ASPxcboVariableTarget" runat="server">
              <Items>
                <dx:ListEditItem Value="7" Text="Day" Selected="true" /><dx:ListEditItem Value="0" Text="Sunday" /><dx:ListEditItem Value="1" Text="Monday" />
                <dx:ListEditItem Value="2" Text="Tuesday" /><dx:ListEditItem Value="3" Text="Wednesday" /><dx:ListEditItem Value="4" Text="Thursday" />
                <dx:ListEditItem Value="5" Text="Friday" /><dx:ListEditItem Value="6" Text="Saturday" />
              </Items>
            </dx:ASPxComboBox></td></tr>
        </table></div>
        <div id="DailyOptions" runat="server">Days
          <dx:ASPxCheckBoxList ID="ASPxchklstDaily" runat="server" RepeatDirection="Horizontal">
            <Items>
              <dx:ListEditItem Value="1" Text="Monday" /><dx:ListEditItem Value="2" Text="Tuesday" /><dx:ListEditItem Value="3" Text="Wednesday" />
              <dx:ListEditItem Value="4" Text="Thursday" /><dx:ListEditItem Value="5" Text="Friday" /><dx:ListEditItem Value="6" Text="Saturday" />
              <dx:ListEditItem Value="7" Text="Sunday" />
            </Items>
          </dx:ASPxCheckBoxList></div>
        <table>
          <tr><td>Start date</td><td><dx:ASPxDateEdit ID="ASPxDateBegin" runat="server" /></td></tr>
          <tr><td>Start time</td><td>
            <dx:ASPxComboBox ID="ASPxcboHour" runat="server">
              <Items>
                <dx:ListEditItem Value="1" Text="1" /><dx:ListEditItem Value="2" Text="2" /><dx:ListEditItem Value="3" Text="3" /><dx:ListEditItem Value="4" Text="4" />
                <dx:ListEditItem Value="5" Text="5" /><dx:ListEditItem Value="6" Text="6" /><dx:ListEditItem Value="7" Text="7" /><dx:ListEditItem Value="8" Text="8" />
                <dx:ListEditItem Value="9" Text="9" /><dx:ListEditItem Value="10" Text="10" /><dx:ListEditItem Value="11" Text="11" /><dx:ListEditItem Value="12" Text="12" />
              </Items>
            </dx:ASPxComboBox> :
            <dx:ASPxComboBox ID="ASPxcboMinute" runat="server">
              <Items>
                <dx:ListEditItem Value="0" Text="00" /><dx:ListEditItem Value="5" Text="05" /><dx:ListEditItem Value="10" Text="10" /><dx:ListEditItem Value="15" Text="15" />
                <dx:ListEditItem Value="20" Text="20" /><dx:ListEditItem Value="25" Text="25" /><dx:ListEditItem Value="30" Text="30" /><dx:ListEditItem Value="35" Text="35" />
                <dx:ListEditItem Value="40" Text="40" /><dx:ListEditItem Value="45" Text="45" /><dx:ListEditItem Value="50" Text="50" /><dx:ListEditItem Value="55" Text="55" />
              </Items>
            </dx:ASPxComboBox>
            <dx:ASPxComboBox ID="ASPxcboAmPm" runat="server">
              <Items><dx:ListEditItem Value="AM" Text="AM" /><dx:ListEditItem Value="PM" Text="PM" /></Items>
            </dx:ASPxComboBox></td></tr>
          <tr><td>End date</td><td><dx:ASPxDateEdit ID="ASPxDateEnd" runat="server" /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>
      <dx:TabPage Text="E-mail"><ContentCollection><dx:ContentControl ID="tabEmail" runat="server">
        Merge the PDFs <dx:ASPxRadioButtonList ID="ASPxrdoMerge" runat="server" RepeatDirection="Horizontal">
          <Items><dx:ListEditItem Value="Y" Text="Yes" /><dx:ListEditItem Value="N" Text="No" /></Items>
        </dx:ASPxRadioButtonList>
        E-mail the output <dx:ASPxRadioButtonList ID="ASPxrdoEmailReport" runat="server" RepeatDirection="Horizontal">
          <Items><dx:ListEditItem Value="Y" Text="Yes" /><dx:ListEditItem Value="N" Text="No" /></Items>
        </dx:ASPxRadioButtonList>
        <table>
          <tr><td>From</td><td><dx:ASPxTextBox ID="ASPxtxtEmailFrom" runat="server" /> <asp:Label ID="lblMailFromValidate" runat="server" Visible="false" /></td></tr>
          <tr><td>To</td><td><dx:ASPxTextBox ID="ASPxtxtSendMailTo" runat="server" /> <asp:Label ID="lblMailToValidate" runat="server" Visible="false" /></td></tr>
          <tr><td>Subject</td><td><dx:ASPxTextBox ID="ASPxtxtMailSubject" runat="server" /> <asp:Label ID="lblMailSubjectValidate" runat="server" Visible="false" /></td></tr>
          <tr><td>Message</td><td><dx:ASPxHtmlEditor ID="ASPxHtmlMailBody" runat="server" /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>
      <dx:TabPage Text="Reports"><ContentCollection><dx:ContentControl ID="tanReports" runat="server">
        <table><tr>
          <td>Available jobs<br /><dx:ASPxListBox ID="lbAvailable" runat="server" SelectionMode="Multiple" /></td>
          <td><dx:ASPxButton ID="btnMoveSelectedItemsToRight" runat="server" Text="&gt;" CausesValidation="false" /><br />
            <dx:ASPxButton ID="btnMoveAllItemsToRight" runat="server" Text="&gt;&gt;" CausesValidation="false" /><br />
            <dx:ASPxButton ID="btnMoveSelectedItemsToLeft" runat="server" Text="&lt;" CausesValidation="false" /><br />
            <dx:ASPxButton ID="btnMoveAllItemsToLeft" runat="server" Text="&lt;&lt;" CausesValidation="false" /></td>
          <td>Jobs in the group<br /><dx:ASPxListBox ID="lbChoosen" runat="server" SelectionMode="Multiple" /></td>
        </tr></table>
      </dx:ContentControl></ContentCollection></dx:TabPage>
    </TabPages>
  </dx:ASPxPageControl>
  <dx:ASPxButton ID="ASPxbtnSave" runat="server" Text="Save" />
  <dx:ASPxButton ID="ASPxbtnCancel" runat="server" Text="Cancel" CausesValidation="false" />
  <asp:Label ID="lblValidationSummary" runat="server" Visible="false" />
</form></body></html>
