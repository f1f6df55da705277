<%@ Page AutoEventWireup="false" Inherits="MelraVel.EditSchedule" Title="Edit Schedule" ValidateRequest="false" %>
<%@ Register TagPrefix="uc" TagName="ReportParameters" Src="~/ReportParameters.ascx" %>
<html><head runat="server"><title>Edit Schedule</title>
<script type="text/javascript">function prepareForm() { }</script></head>
<body><form id="form1" runat="server">
  <h2><asp:Label ID="lblScheduleName" runat="server" Text="New Schedule" /></h2>
  <asp:Label ID="lblValidationSummaryTop" runat="server" Visible="false" />
  <dx:ASPxPageControl ID="ASPxPageControl1" runat="server" ActiveTabIndex="0">
    <TabPages>
      <dx:TabPage Text="General"><ContentCollection><dx:ContentControl ID="tabDocument" runat="server">
        <table>
          <tr id="NotSupportedRow" runat="server"><td colspan="2">This document type cannot be scheduled.</td></tr>
          <tr id="JobIDRow" runat="server"><td>Job ID</td><td><asp:Label ID="lblJobID" runat="server" Text="0" /></td></tr>
          <tr id="JobDescriptionRow" runat="server"><td>Description</td><td><asp:TextBox ID="txtJobDescription" runat="server" MaxLength="50" />
            <asp:RequiredFieldValidator ID="ctlValidateJobDesc" runat="server" ControlToValidate="txtJobDescription" ErrorMessage="Description required" /></td></tr>
          <tr id="OutputFormatRow" runat="server"><td>Output Format</td><td>
            <dx:ASPxComboBox ID="cboOutputType" runat="server">
              <Items>
                <dx:ListEditItem Value="1" Text="Crystal Report (rpt)" />
                <dx:ListEditItem Value="2" Text="Adobe Acrobat (pdf)" />
                <dx:ListEditItem Value="3" Text="Microsoft Excel (xls)" />
                <dx:ListEditItem Value="9" Text="Microsoft Excel Data Only (xls)" />
                <dx:ListEditItem Value="12" Text="Microsoft Excel Workbook Data Only (xlsx)" />
                <dx:ListEditItem Value="4" Text="Comma Separated Values (csv)" />
                <dx:ListEditItem Value="5" Text="Text (txt)" />
                <dx:ListEditItem Value="7" Text="Tab Separated Text (txt)" />
                <dx:ListEditItem Value="6" Text="Microsoft Word (rtf)" />
                <dx:ListEditItem Value="8" Text="Rich Text (rtf)" />
                <dx:ListEditItem Value="10" Text="Editable Rich Text (rtf)" />
                <dx:ListEditItem Value="11" Text="XML (xml)" />
              </Items>
            </dx:ASPxComboBox></td></tr>
        </table>
        <dx:ASPxPanel ID="pnlExcel" runat="server">
          <dx:ASPxLabel ID="lblExcelTitle" runat="server" Text="Excel options" />
          <dx:ASPxCheckBox ID="chkUseExcelExportOptions" runat="server" Text="Use these options" />
          <dx:ASPxRadioButton ID="optColumnWidthObject" runat="server" GroupName="ColumnWidth" Text="Column width from objects in" Checked="true" />
          <dx:ASPxComboBox ID="ASPxcboExcelAreaType" runat="server">
            <Items>
              <dx:ListEditItem Value="Detail" Text="Detail" Selected="true" />
              <dx:ListEditItem Value="GroupFooter" Text="Group Footer" />
              <dx:ListEditItem Value="GroupHeader" Text="Group Header" />
              <dx:ListEditItem Value="PageFooter" Text="Page Footer" />
              <dx:ListEditItem Value="PageHeader" Text="Page Header" />
              <dx:ListEditItem Value="ReportFooter" Text="Report Footer" />
              <dx:ListEditItem Value="ReportHeader" Text="Report Header" />
            </Items>
          </dx:ASPxComboBox>
          <dx:ASPxRadioButton ID="optConstantColumnWidth" runat="server" GroupName="ColumnWidth" Text="Constant column width" />
          <dx:ASPxTextBox ID="txtConstantColumnWidth" runat="server" Text="36" /><br />
          <dx:ASPxCheckBox ID="chkExportObjectFormatting" runat="server" Text="Export object formatting" />
          <dx:ASPxCheckBox ID="chkMaintainColumnAlignment" runat="server" Text="Maintain column alignment" />
          <dx:ASPxCheckBox ID="chkExportImages" runat="server" Text="Export images" />
          <dx:ASPxCheckBox ID="chkExportPageHeaderFooter" runat="server" Text="Export page header and footer" />
          <dx:ASPxCheckBox ID="chkUseWorksheetFunctions" runat="server" Text="Use worksheet functions for summaries" />
          <dx:ASPxCheckBox ID="chkSimplifyPageHeaders" runat="server" Text="Simplify page headers" />
          <dx:ASPxCheckBox ID="chkMaintainRelativeObjectPosition" runat="server" Text="Maintain relative object position" />
          <dx:ASPxCheckBox ID="chkShowGroupOutlines" runat="server" Text="Show group outlines" />
        </dx:ASPxPanel>
        <dx:ASPxPanel ID="pnlCSV" runat="server">
          <dx:ASPxLabel ID="lblCSVTitle" runat="server" Text="CSV options" />
          <dx:ASPxCheckBox ID="chkUseCSVExportOptions" runat="server" Text="Use these options" />
          <dx:ASPxLabel ID="lblDelimiter" runat="server" Text="Delimiter" /> <dx:ASPxTextBox ID="txtDelimiter" runat="server" Text='"' />
          <dx:ASPxLabel ID="lblSeparator" runat="server" Text="Separator" /> <dx:ASPxTextBox ID="txtSeparator" runat="server" Text="," />
          <dx:ASPxLabel ID="lblMode" runat="server" Text="Mode" />
          <dx:ASPxComboBox ID="cboMode" runat="server">
            <Items><dx:ListEditItem Value="Standard" Text="Standard" Selected="true" /><dx:ListEditItem Value="Legacy" Text="Legacy" /></Items>
          </dx:ASPxComboBox><br />
          Report and page sections:
          <dx:ASPxRadioButton ID="radioCSVReportExport" runat="server" GroupName="CSVReport" Text="Export" Checked="true" />
          <dx:ASPxCheckBox ID="chkCSVReportIsolate" runat="server" Text="Isolate" />
          <dx:ASPxRadioButton ID="radioCSVReportDoNotExport" runat="server" GroupName="CSVReport" Text="Do not export" /><br />
          Group sections:
          <dx:ASPxRadioButton ID="radioCSVGroupExport" runat="server" GroupName="CSVGroup" Text="Export" Checked="true" />
          <dx:ASPxCheckBox ID="chkCSVGroupIsolate" runat="server" Text="Isolate" />
          <dx:ASPxRadioButton ID="radioCSVGroupDoNotExport" runat="server" GroupName="CSVGroup" Text="Do not export" />
        </dx:ASPxPanel>
        <dx:ASPxPanel ID="pnlPDF" runat="server">
          <dx:ASPxLabel ID="lblPDFTitle" runat="server" Text="PDF options" />
          <dx:ASPxCheckBox ID="chkUsePDFExportOptions" runat="server" Text="Use these options" />
          <dx:ASPxRadioButton ID="radioPDFPageRangeAll" runat="server" GroupName="PDFRange" Text="All pages" Checked="true" />
          <dx:ASPxRadioButton ID="radioPDFPageRangeFromTo" runat="server" GroupName="PDFRange" Text="Pages from" />
          <dx:ASPxTextBox ID="ASPxtxtPDFPageRangeFrom" runat="server" /> to <dx:ASPxTextBox ID="ASPxtxtPDFPageRangeTo" runat="server" />
          <dx:ASPxCheckBox ID="ASPxchkPDFCreateBookmarks" runat="server" Text="Create bookmarks from group tree" />
        </dx:ASPxPanel>
        <table>
          <tr id="DisableLiveDataRow" runat="server"><td>Disable live data</td><td>
            <asp:RadioButton ID="optLiveDataYes" runat="server" GroupName="LiveData" Text="Yes" />
            <asp:RadioButton ID="optLiveDataNo" runat="server" GroupName="LiveData" Text="No" /></td></tr>
          <tr><td><dx:ASPxCheckBox ID="chkSaveOutput" runat="server" Text="Save output" /></td><td>
            <dx:ASPxRadioButtonList ID="radioSaveOutput" runat="server" RepeatDirection="Horizontal">
              <Items><dx:ListEditItem Value="overwrite" Text="Overwrite" /><dx:ListEditItem Value="append" Text="Append date" /></Items>
            </dx:ASPxRadioButtonList></td></tr>
          <tr id="rowActive" runat="server"><td>Active</td><td><asp:CheckBox ID="chkActive" runat="server" /></td></tr>
          <tr><td>Last run</td><td><asp:Label ID="lblLastExecution" runat="server" /></td></tr>
          <tr><td>Created</td><td><asp:Label ID="lblCreated" runat="server" /></td></tr>
          <tr><td>Modified</td><td><asp:Label ID="lblModified" runat="server" /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Document"><ContentCollection><dx:ContentControl ID="tabFolder" runat="server">
        <table>
          <tr id="RoleListRow" runat="server"><td>Run as role</td><td>
            <asp:DropDownList ID="ddlRoleList" runat="server" DataTextField="Role" DataValueField="RoleID" />
            <asp:CheckBox ID="chkUseEachUserInRole" runat="server" Text="Run for each user in the role" /></td></tr>
          <tr><td>Document</td><td><telerik:RadTreeView ID="RadTreeFolders" runat="server" CheckBoxes="true" /></td></tr>
          <tr><td>Parameters</td><td id="cellReportParameters" runat="server"><uc:ReportParameters ID="ctlParameters" runat="server" /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Output File Name"><ContentCollection><dx:ContentControl ID="tabOutputFileName" runat="server">
        File name <dx:ASPxTextBox ID="txtOutputFileName" runat="server" Text="[FileName]_[Date:yyyy_MM_dd hhmmssff]" /><br />
        Date offset <dx:ASPxSpinEdit ID="spinDateOffset" runat="server" Value="0" />
        <dx:ASPxComboBox ID="cboDatePart" runat="server">
          <Items>
            <dx:ListEditItem Value="minute" Text="Minutes" />
            <dx:ListEditItem Value="hour" Text="Hours" />
            <dx:ListEditItem Value="day" Text="Days" Selected="true" />
            <dx:ListEditItem Value="month" Text="Months" />
            <dx:ListEditItem Value="year" Text="Years" />
          </Items>
        </dx:ASPxComboBox>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="External Parameters"><ContentCollection><dx:ContentControl ID="tabExternalParams" runat="server">
        <asp:CheckBox ID="chkExternalParamEnabled" runat="server" Text="Run once per row of an external query" /><br />
        Connection <asp:DropDownList ID="ddlExternalParamConnection" runat="server" DataTextField="ServerName" DataValueField="ID" /><br />
        SQL <asp:TextBox ID="txtExternalParamSQL" runat="server" TextMode="MultiLine" /><br />
        <asp:LinkButton ID="btnTestParams" runat="server" Text="Test" /> <asp:DropDownList ID="ddlTestParams" runat="server" />
        <span id="ctlTestError" runat="server"></span><br />
        Parameter 1 <asp:TextBox ID="txtExternalParam1" runat="server" />
        Parameter 2 <asp:TextBox ID="txtExternalParam2" runat="server" />
        Parameter 3 <asp:TextBox ID="txtExternalParam3" runat="server" /><br />
        E-mail column <asp:TextBox ID="txtExternalParamEmail" runat="server" />
        Static e-mail <asp:TextBox ID="txtExternalParamStaticEmail" runat="server" />
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Schedule"><ContentCollection><dx:ContentControl ID="tabSchedule" runat="server">
        Frequency
        <dx:ASPxComboBox ID="ASPxcboFrequency" runat="server">
          <Items>
            <dx:ListEditItem Value="3" Text="One Time" />
            <dx:ListEditItem Value="8" Text="Every x Minutes" />
            <dx:ListEditItem Value="2" Text="Hourly" />
            <dx:ListEditItem Value="1" Text="Daily" />
            <dx:ListEditItem Value="4" Text="Weekly" />
            <dx:ListEditItem Value="5" Text="Monthly" />
            <dx:ListEditItem Value="6" Text="Quarterly" />
            <dx:ListEditItem Value="7" Text="Yearly" />
          </Items>
        </dx:ASPxComboBox>
        <div id="ctlMonthOptions" runat="server"><table>
          <tr id="rowDay" runat="server"><td><dx:ASPxRadioButton ID="ASPxrdoSpecificDay" runat="server" GroupName="MonthlyType" Text="Day" /></td><td>
            <dx:ASPxComboBox ID="ASPxcboDay" runat="server">
              <Items>
                <dx:ListEditItem Value="1" Text="1" /><dx:ListEditItem Value="2" Text="2" /><dx:ListEditItem Value="3" Text="3" /><dx:ListEditItem Value="4" Text="4" />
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
        <div id="WeeklyOptions" runat="server">Every <dx:ASPxSpinEdit ID="ASPxspinWeeklyRecurrence" runat="server" Value="1" MinValue="1" MaxValue="52" /> week(s)</div>
        <div id="HourlyOptions" runat="server">Every
          <dx:ASPxComboBox ID="ASPxcboHourlyInterval" runat="server">
            <Items>
              <dx:ListEditItem Value="1" Text="1" Selected="true" /><dx:ListEditItem Value="2" Text="2" /><dx:ListEditItem Value="3" Text="3" /><dx:ListEditItem Value="4" Text="4" />
              <dx:ListEditItem Value="6" Text="6" /><dx:ListEditItem Value="8" Text="8" /><dx:ListEditItem Value="12" Text="12" />
            </Items>
          </dx:ASPxComboBox> hour(s)
          <dx:ASPxCheckBox ID="ASPxchkUseCustomHours" runat="server" Text="Only between" />
          <dx:ASPxComboBox ID="ASPxcboHourlyStartTime" runat="server">
            <Items>
              <dx:ListEditItem Value="0" Text="0:00" /><dx:ListEditItem Value="1" Text="1:00" /><dx:ListEditItem Value="2" Text="2:00" /><dx:ListEditItem Value="3" Text="3:00" />
              <dx:ListEditItem Value="4" Text="4:00" /><dx:ListEditItem Value="5" Text="5:00" /><dx:ListEditItem Value="6" Text="6:00" /><dx:ListEditItem Value="7" Text="7:00" />
              <dx:ListEditItem Value="8" Text="8:00" Selected="true" /><dx:ListEditItem Value="9" Text="9:00" /><dx:ListEditItem Value="10" Text="10:00" /><dx:ListEditItem Value="11" Text="11:00" />
              <dx:ListEditItem Value="12" Text="12:00" /><dx:ListEditItem Value="13" Text="13:00" /><dx:ListEditItem Value="14" Text="14:00" /><dx:ListEditItem Value="15" Text="15:00" />
              <dx:ListEditItem Value="16" Text="16:00" /><dx:ListEditItem Value="17" Text="17:00" /><dx:ListEditItem Value="18" Text="18:00" /><dx:ListEditItem Value="19" Text="19:00" />
              <dx:ListEditItem Value="20" Text="20:00" /><dx:ListEditItem Value="21" Text="21:00" /><dx:ListEditItem Value="22" Text="22:00" /><dx:ListEditItem Value="23" Text="23:00" />
            </Items>
          </dx:ASPxComboBox> and
          <dx:ASPxComboBox ID="ASPxcboHourlyEndTime" runat="server">
            <Items>
              <dx:ListEditItem Value="0" Text="0:00" /><dx:ListEditItem Value="1" Text="1:00" /><dx:ListEditItem Value="2" Text="2:00" /><dx:ListEditItem Value="3" Text="3:00" />
              <dx:ListEditItem Value="4" Text="4:00" /><dx:ListEditItem Value="5" Text="5:00" /><dx:ListEditItem Value="6" Text="6:00" /><dx:ListEditItem Value="7" Text="7:00" />
              <dx:ListEditItem Value="8" Text="8:00" /><dx:ListEditItem Value="9" Text="9:00" /><dx:ListEditItem Value="10" Text="10:00" /><dx:ListEditItem Value="11" Text="11:00" />
              <dx:ListEditItem Value="12" Text="12:00" /><dx:ListEditItem Value="13" Text="13:00" /><dx:ListEditItem Value="14" Text="14:00" /><dx:ListEditItem Value="15" Text="15:00" />
              <dx:ListEditItem Value="16" Text="16:00" /><dx:ListEditItem Value="17" Text="17:00" Selected="true" /><dx:ListEditItem Value="18" Text="18:00" /><dx:ListEditItem Value="19" Text="19:00" />
              <dx:ListEditItem Value="20" Text="20:00" /><dx:ListEditItem Value="21" Text="21:00" /><dx:ListEditItem Value="22" Text="22:00" /><dx:ListEditItem Value="23" Text="23:00" />
            </Items>
          </dx:ASPxComboBox></div>
        <div id="MinuteOptions" runat="server">Every
          <dx:ASPxComboBox ID="ASPxcboMinuteInterval" runat="server">
            <Items>
              <dx:ListEditItem Value="5" Text="5" Selected="true" /><dx:ListEditItem Value="10" Text="10" /><dx:ListEditItem Value="15" Text="15" />
              <dx:ListEditItem Value="20" Text="20" /><dx:ListEditItem Value="30" Text="30" />
            </Items>
          </dx:ASPxComboBox> minutes</div>
        <table>
          <tr><td>Start date</td><td><dx:ASPxDateEdit ID="ASPxDateBegin" runat="server" /></td></tr>
          <tr><td>Start time</td><td>
            <asp:DropDownList ID="ddlHour" runat="server">
              <asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem>
              <asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem>
              <asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem>
            </asp:DropDownList> :
            <asp:DropDownList ID="ddlMinute" runat="server">
              <asp:ListItem Value="0">00</asp:ListItem><asp:ListItem Value="1">01</asp:ListItem><asp:ListItem Value="2">02</asp:ListItem><asp:ListItem Value="3">03</asp:ListItem>
              <asp:ListItem Value="4">04</asp:ListItem><asp:ListItem Value="5">05</asp:ListItem><asp:ListItem Value="6">06</asp:ListItem><asp:ListItem Value="7">07</asp:ListItem>
              <asp:ListItem Value="8">08</asp:ListItem><asp:ListItem Value="9">09</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem>
              <asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem>
              <asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem>
              <asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem>
              <asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem>
              <asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem>
              <asp:ListItem>32</asp:ListItem><asp:ListItem>33</asp:ListItem><asp:ListItem>34</asp:ListItem><asp:ListItem>35</asp:ListItem>
              <asp:ListItem>36</asp:ListItem><asp:ListItem>37</asp:ListItem><asp:ListItem>38</asp:ListItem><asp:ListItem>39</asp:ListItem>
              <asp:ListItem>40</asp:ListItem><asp:ListItem>41</asp:ListItem><asp:ListItem>42</asp:ListItem><asp:ListItem>43</asp:ListItem>
              <asp:ListItem>44</asp:ListItem><asp:ListItem>45</asp:ListItem><asp:ListItem>46</asp:ListItem><asp:ListItem>47</asp:ListItem>
              <asp:ListItem>48</asp:ListItem><asp:ListItem>49</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>51</asp:ListItem>
              <asp:ListItem>52</asp:ListItem><asp:ListItem>53</asp:ListItem><asp:ListItem>54</asp:ListItem><asp:ListItem>55</asp:ListItem>
              <asp:ListItem>56</asp:ListItem><asp:ListItem>57</asp:ListItem><asp:ListItem>58</asp:ListItem><asp:ListItem>59</asp:ListItem>
            </asp:DropDownList>
            <asp:DropDownList ID="ddlAmPm" runat="server"><asp:ListItem>AM</asp:ListItem><asp:ListItem>PM</asp:ListItem></asp:DropDownList></td></tr>
          <tr><td>End date</td><td><dx:ASPxDateEdit ID="ASPxDateEnd" runat="server" /></td></tr>
          <tr><td>Keep history</td><td><asp:TextBox ID="txtScheduleHistoryDuration" runat="server" />
            <asp:RangeValidator ID="valScheduleHistoryDuration" runat="server" ControlToValidate="txtScheduleHistoryDuration" Type="Integer" MinimumValue="0" MaximumValue="9999" ErrorMessage="Whole number required" />
            <asp:DropDownList ID="ddlScheduleHistoryType" runat="server">
              <asp:ListItem Value="" Text="Global setting" /><asp:ListItem Value="items" Text="Items" />
              <asp:ListItem Value="days" Text="Days" /><asp:ListItem Value="off" Text="Off" />
            </asp:DropDownList>
            <asp:Button ID="btnCleanHistory" runat="server" Text="Clean History" CausesValidation="false" /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="E-mail"><ContentCollection><dx:ContentControl ID="tabEmail" runat="server">
        <asp:RadioButtonList ID="optIsEmailReport" runat="server" RepeatDirection="Horizontal">
          <asp:ListItem Value="Y" Text="E-mail the output" /><asp:ListItem Value="N" Text="Do not e-mail" />
        </asp:RadioButtonList>
        <table>
          <tr><td>From</td><td><asp:TextBox ID="txtMailFrom" runat="server" /> <asp:Label ID="lblMailFromValidate" runat="server" Visible="false" /></td></tr>
          <tr><td>To</td><td><asp:TextBox ID="txtSendMailTo" runat="server" /> <asp:Label ID="lblMailToValidate" runat="server" Visible="false" /></td></tr>
        </table>
        <dx:ASPxRoundPanel ID="panelEmailOptions" runat="server" HeaderText="More recipients" ShowCollapseButton="true">
          <dx:ASPxCheckBox ID="ASPxchkUseRoleForEmail" runat="server" Text="Send to the users of role" />
          <dx:ASPxComboBox ID="ASPxcboEmailRoles" runat="server" TextField="Role" ValueField="RoleID" /><br />
          <dx:ASPxCheckBox ID="ASPxchkEnableExternalEmail" runat="server" Text="Send to the addresses of a query" />
          <dx:ASPxComboBox ID="ASPxcboEmailDataConnection" runat="server" TextField="ServerName" ValueField="ID" />
          <dx:ASPxMemo ID="ASPxmemoEmailSQL" runat="server" />
          <dx:ASPxButton ID="ASPxbtnEmailTest" runat="server" Text="Test" CausesValidation="false" />
          <dx:ASPxComboBox ID="ASPxcboEmailTest" runat="server" />
          <span id="ctlEmailTestMessage" runat="server"></span>
        </dx:ASPxRoundPanel>
        <table>
          <tr><td>Subject</td><td><asp:TextBox ID="txtMailSubject" runat="server" /> <asp:Label ID="lblMailSubjectValidate" runat="server" Visible="false" /></td></tr>
          <tr><td>Message</td><td><dx:ASPxHtmlEditor ID="ASPxHtmlMail" runat="server" /></td></tr>
          <tr><td>One mail per recipient</td><td><asp:DropDownList ID="ddlEmailOneAtATime" runat="server">
            <asp:ListItem Value="global" Text="Global setting" /><asp:ListItem Value="yes" Text="Yes" /><asp:ListItem Value="no" Text="No" />
          </asp:DropDownList></td></tr>
          <tr><td><asp:CheckBox ID="chkUnsubscribe" runat="server" Text="Unsubscribe link" AutoPostBack="true" /></td><td><asp:TextBox ID="txtUnsubscribe" runat="server" /></td></tr>
          <tr><td><asp:CheckBox ID="chkRunReport" runat="server" Text="Run report link" AutoPostBack="true" /></td><td><asp:TextBox ID="txtRunReport" runat="server" /></td></tr>
          <tr><td><asp:CheckBox ID="chkEditSchedule" runat="server" Text="Edit schedule link" AutoPostBack="true" /></td><td><asp:TextBox ID="txtEditSchedule" runat="server" /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Alerts"><ContentCollection><dx:ContentControl ID="tabAlert" runat="server">
        Alert job <dx:ASPxRadioButtonList ID="rdoIsAlert" runat="server" RepeatDirection="Horizontal">
          <Items><dx:ListEditItem Value="yes" Text="Yes" /><dx:ListEditItem Value="no" Text="No" Selected="true" /></Items>
        </dx:ASPxRadioButtonList>
        Save empty alerts <dx:ASPxRadioButtonList ID="rdoSaveEmptyAlert" runat="server" RepeatDirection="Horizontal">
          <Items><dx:ListEditItem Value="yes" Text="Yes" /><dx:ListEditItem Value="no" Text="No" Selected="true" /></Items>
        </dx:ASPxRadioButtonList>
        Alert column <dx:ASPxComboBox ID="cboAlertColumnList" runat="server" />
        <asp:ObjectDataSource ID="dataAlerts" runat="server" TypeName="FenreNix.AlertDetail" SelectMethod="GetAlertDetailsByJobID"
            InsertMethod="InsertAlertDetail" UpdateMethod="UpdateAlertDetail" DeleteMethod="DeleteAlertDetail">
          <SelectParameters><asp:ControlParameter Name="jobID" ControlID="lblJobID" PropertyName="Text" Type="Int32" /></SelectParameters>
          <InsertParameters><asp:Parameter Name="jobID" Type="Int32" /></InsertParameters>
          <UpdateParameters><asp:Parameter Name="ID" Type="Int32" /><asp:Parameter Name="jobID" Type="Int32" /></UpdateParameters>
          <DeleteParameters><asp:Parameter Name="ID" Type="Int32" /></DeleteParameters>
        </asp:ObjectDataSource>
        <asp:ObjectDataSource ID="dataOperators" runat="server" TypeName="FenreNix.Operators" SelectMethod="GetOperators" />
        <dx:ASPxGridView ID="grdAlerts" runat="server" KeyFieldName="ID" DataSourceID="dataAlerts">
          <Columns>
            <dx:GridViewCommandColumn ShowEditButton="true" ShowDeleteButton="true" ShowNewButtonInHeader="true" />
            <dx:GridViewDataColumn FieldName="AlertOperator" Caption="Operator" />
            <dx:GridViewDataColumn FieldName="SelectionValue" Caption="Value" />
            <dx:GridViewDataColumn FieldName="ReceiverEmail" Caption="Send to" />
          </Columns>
        </dx:ASPxGridView>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Delivery"><ContentCollection><dx:ContentControl ID="tabUnmanaged" runat="server">
        <dx:ASPxRoundPanel ID="pnlUnmanagedOutput" runat="server" HeaderText="Unmanaged folder">
          <dx:ASPxRadioButtonList ID="rdoUnmanagedOutput" runat="server" RepeatDirection="Horizontal">
            <Items><dx:ListEditItem Value="yes" Text="Copy output to a folder" /><dx:ListEditItem Value="no" Text="No" Selected="true" /></Items>
          </dx:ASPxRadioButtonList>
          Folder and file <dx:ASPxTextBox ID="ASPxUnmanagedFileName" runat="server" />
          <dx:ASPxCheckBox ID="chkUseOutputFileName" runat="server" Text="Use the output file name" />
        </dx:ASPxRoundPanel>
        <dx:ASPxRoundPanel ID="pnlFTP" runat="server" HeaderText="FTP">
          <dx:ASPxRadioButtonList ID="ASPxrdoFTPType" runat="server" RepeatDirection="Horizontal">
            <Items><dx:ListEditItem Value="standard" Text="FTP" Selected="true" /><dx:ListEditItem Value="sftp" Text="SFTP" /></Items>
          </dx:ASPxRadioButtonList>
          <table>
            <tr><td>Host</td><td><dx:ASPxTextBox ID="ASPxtxtHostname" runat="server" /></td></tr>
            <tr><td>Port</td><td><dx:ASPxTextBox ID="ASPxtxtFTPPort" runat="server" /></td></tr>
            <tr><td>Transfer type</td><td><dx:ASPxComboBox ID="cboTransferType" runat="server">
              <Items><dx:ListEditItem Value="BINARY" Text="Binary" Selected="true" /><dx:ListEditItem Value="ASCII" Text="ASCII" /></Items>
            </dx:ASPxComboBox></td></tr>
            <tr><td>Connect mode</td><td><dx:ASPxComboBox ID="cboConnectMode" runat="server">
              <Items><dx:ListEditItem Value="passive" Text="Passive" Selected="true" /><dx:ListEditItem Value="active" Text="Active" /></Items>
            </dx:ASPxComboBox></td></tr>
            <tr><td>User</td><td><dx:ASPxTextBox ID="ASPxtxtUsername" runat="server" /></td></tr>
            <tr><td>Password</td><td><dx:ASPxTextBox ID="ASPxtxtFTPPassword" runat="server" Password="true" />
              <dx:ASPxTextBox ID="ASPxtxtCurrentPassword" runat="server" Password="true" ClientVisible="false" /></td></tr>
            <tr><td>Passphrase</td><td><dx:ASPxTextBox ID="ASPxtxtFTPPassphrase" runat="server" Password="true" /></td></tr>
            <tr><td>Remote folder</td><td><dx:ASPxTextBox ID="ASPxtxtFTPRemoteFolder" runat="server" /></td></tr>
            <tr><td>File name</td><td><dx:ASPxCheckBox ID="ASPxchkFTPFilename" runat="server" Text="Use the output file name" />
              <dx:ASPxTextBox ID="ASPxtxtFTPFileName" runat="server" /></td></tr>
          </table>
        </dx:ASPxRoundPanel>
        <dx:ASPxRoundPanel ID="pnlPrinter" runat="server" HeaderText="Printer">
          <table><tr id="PrinterRow" runat="server"><td>Printer</td><td>
            <asp:DropDownList ID="ddlPrinters" runat="server" AutoPostBack="true" /> <asp:TextBox ID="txtPrinter" runat="server" /></td></tr></table>
        </dx:ASPxRoundPanel>
      </dx:ContentControl></ContentCollection></dx:TabPage>
    </TabPages>
  </dx:ASPxPageControl>
  <asp:Button ID="btnSave" runat="server" Text="Save" />
  <asp:Button ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
  <asp:Label ID="lblValidationSummary" runat="server" Visible="false" />
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
</form></body></html>
