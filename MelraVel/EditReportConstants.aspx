<%@ Page AutoEventWireup="false" Inherits="MelraVel.EditReportConstants" Title="System Setup and Configuration" %>
<html>
<head runat="server"><title>System Setup and Configuration</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>System Setup and Configuration</h2>
  <dx:ASPxPageControl ID="ASPxPageControl1" runat="server" ActiveTabIndex="0">
    <TabPages>
      <dx:TabPage Text="Security">
        <ContentCollection>
          <dx:ContentControl ID="tabGeneral" runat="server">
            <asp:CheckBox ID="chkUseWindowsUserId" runat="server" Text="Use Windows user ID (integrated security)" /><br />
            <asp:CheckBox ID="chkUseRowSecurity" runat="server" Text="Use row level security" /><br />
            <asp:CheckBox ID="chkUseReportSecurity" runat="server" Text="Use report security" /><br />
            <asp:CheckBox ID="chkIncludeDate" runat="server" Text="Include the date in exported file names" /><br />
            <asp:CheckBox ID="chkShowParameters" runat="server" Text="Show all parameters at report level" /><br />
            <asp:CheckBox ID="chkEncryptPasswords" runat="server" Text="Encrypt passwords" /><br />
            <asp:CheckBox ID="chkMinimalHomePage" runat="server" Text="Minimal home page" /><br />
            <asp:CheckBox ID="chkDisplayFavorites" runat="server" Text="Display favorites" /><br />
            <asp:CheckBox ID="chkRSExpressActive" runat="server" Text="RS Express active" /><br />
            <asp:CheckBox ID="chkRSExpressUseKey" runat="server" Text="RS Express uses a unique key" /><br />
            <asp:CheckBox ID="chkRSExpressEncryptedUserName" runat="server" Text="RS Express uses the encrypted user name" /><br />
            <dx:ASPxButton ID="ASPxPurgeCache1" runat="server" Text="Purge cache" CausesValidation="false" />
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Home Page">
        <ContentCollection>
          <dx:ContentControl ID="tabHomePage" runat="server">
            <table>
              <tr><td>Company name</td><td><asp:TextBox ID="txtCompanyName" runat="server" /></td></tr>
              <tr><td>Help line</td><td><asp:TextBox ID="txtHelpLine" runat="server" /></td></tr>
              <tr><td>Footer text</td><td><asp:TextBox ID="txtFooterText" runat="server" /></td></tr>
              <tr><td>Home page title</td><td><asp:TextBox ID="txtHomeTitle" runat="server" /></td></tr>
              <tr><td>Home page text</td><td><asp:TextBox ID="txtHomePageText" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
              <tr><td>Default style sheet</td><td><asp:DropDownList ID="ddlDefaultStyleSheet" runat="server" DataTextField="FileName" DataValueField="FileName" AppendDataBoundItems="true"><asp:ListItem Text="(none)" Value="" /></asp:DropDownList></td></tr>
              <tr><td>Theme</td><td><asp:DropDownList ID="ddlTheme" runat="server">
                <asp:ListItem Value="Office2010Blue" /><asp:ListItem Value="Office2010Black" /><asp:ListItem Value="Office2010Silver" />
                <asp:ListItem Value="Aqua" /><asp:ListItem Value="Glass" /><asp:ListItem Value="Moderno" /></asp:DropDownList></td></tr>
              <tr><td>Home page message</td><td><asp:TextBox ID="txtHomePageMessage" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
            </table>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Links">
        <ContentCollection>
          <dx:ContentControl ID="tabLinks" runat="server">
            <asp:ObjectDataSource ID="dataLinks" runat="server" TypeName="FenreNix.Link"
                SelectMethod="GetLinks" InsertMethod="InsertLink" UpdateMethod="UpdateLink" DeleteMethod="DeleteLink" />
            <dx:ASPxGridView ID="gridLinks" runat="server" KeyFieldName="ID" DataSourceID="dataLinks">
              <Columns>
                <dx:GridViewDataColumn FieldName="HyperLink" Caption="Hyperlink" />
                <dx:GridViewDataColumn FieldName="LinkDescription" Caption="Description" />
                <dx:GridViewCommandColumn Name="Commands" ShowNewButtonInHeader="true" ShowEditButton="true" ShowDeleteButton="true" />
              </Columns>
            </dx:ASPxGridView>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Publishing">
        <ContentCollection>
          <dx:ContentControl ID="tabPublishing" runat="server">
            <asp:CheckBox ID="chkRequireTitle" runat="server" Text="Title is required" /><br />
            <asp:CheckBox ID="chkRequireDescription" runat="server" Text="Description is required" /><br />
            <asp:CheckBox ID="chkRequireAuthor" runat="server" Text="Author is required" /><br />
            <asp:CheckBox ID="chkRequireAuthorContact" runat="server" Text="Author contact is required" />
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Viewer">
        <ContentCollection>
          <dx:ContentControl ID="tabViewer" runat="server">
            <p>Default viewer: <asp:RadioButton ID="optViewerCR" runat="server" GroupName="Viewer" Text="Crystal web viewer" />
              <asp:RadioButton ID="optViewerPDF" runat="server" GroupName="Viewer" Text="PDF" /></p>
            <p>Print mode: <asp:RadioButton ID="optPrintPDF" runat="server" GroupName="PrintMode" Text="PDF" />
              <asp:RadioButton ID="optPrintActiveX" runat="server" GroupName="PrintMode" Text="ActiveX" /></p>
            <asp:CheckBox ID="chkGlobalPrintSecurity" runat="server" Text="Global print security" /><br />
            <asp:CheckBox ID="chkGlobalExportSecurity" runat="server" Text="Global export security" /><br />
            <asp:CheckBox ID="chkRefreshToolbarButton" runat="server" Text="Hide the refresh button" /><br />
            <asp:CheckBox ID="chkSearchToolbarButton" runat="server" Text="Hide the search button" /><br />
            <asp:CheckBox ID="chkOpenHyperlinks" runat="server" Text="Open hyperlinks in a new window" />
            <p>Allowed export formats:</p>
            <asp:CheckBoxList ID="chkAllowedExports" runat="server">
              <asp:ListItem Text="Crystal Reports (RPT)" Value="1" /><asp:ListItem Text="PDF" Value="2" />
              <asp:ListItem Text="Excel" Value="4" /><asp:ListItem Text="Excel data only" Value="8" />
              <asp:ListItem Text="Word" Value="16" /><asp:ListItem Text="Editable RTF" Value="32" />
              <asp:ListItem Text="RTF" Value="64" /><asp:ListItem Text="Read-only RPT" Value="128" />
              <asp:ListItem Text="XML" Value="256" /><asp:ListItem Text="CSV" Value="512" />
              <asp:ListItem Text="Text" Value="1024" />
            </asp:CheckBoxList>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Scheduler">
        <ContentCollection>
          <dx:ContentControl ID="tabScheduler" runat="server">
            <dx:ASPxLabel ID="lblSchedulerOptions" runat="server" Text="Scheduler options" />
            <table>
              <tr><td><dx:ASPxLabel ID="lblHistoryDuration" runat="server" Text="History duration" /></td>
                <td><dx:ASPxTextBox ID="ASPxtxtScheduleHistoryDuration" runat="server" />
                  <asp:RangeValidator ID="valScheduleHistoryDuration" runat="server" ControlToValidate="ASPxtxtScheduleHistoryDuration" Type="Integer" MinimumValue="0" MaximumValue="100000" ErrorMessage="Enter a whole number." /></td></tr>
              <tr><td><dx:ASPxLabel ID="ASPxlblScheduleHistoryType" runat="server" Text="History kept by" /></td>
                <td><dx:ASPxComboBox ID="ASPxcboScheduleHistoryType" runat="server">
                  <Items><dx:ListEditItem Text="Items" Value="items" /><dx:ListEditItem Text="Days" Value="days" /><dx:ListEditItem Text="Off" Value="off" /></Items>
                </dx:ASPxComboBox></td></tr>
              <tr><td><dx:ASPxLabel ID="ASPxlblPrintOptions" runat="server" Text="Print method" /></td>
                <td><dx:ASPxRadioButtonList ID="ASPxrdoPrintOptions" runat="server">
                  <Items><dx:ListEditItem Text="Crystal Reports engine" Value="CrystalReportsEngine" /><dx:ListEditItem Text="Adobe Reader" Value="AdobeReader" /></Items>
                </dx:ASPxRadioButtonList></td></tr>
              <tr><td><dx:ASPxLabel ID="ASPxlblAdobeReaderLocation" runat="server" Text="Adobe Reader location" /></td>
                <td><dx:ASPxTextBox ID="ASPxtxtAdobeReaderLocation" runat="server" /></td></tr>
              <tr><td><dx:ASPxLabel ID="ASPxlblLimitScheduler" runat="server" Text="Limit schedulers" /></td>
                <td><dx:ASPxCheckBox ID="ASPxchkLimitSchedulers" runat="server" /></td></tr>
              <tr><td><dx:ASPxLabel ID="ASPxlblSchedulerLookback" runat="server" Text="Missed jobs look back (minutes)" /></td>
                <td><dx:ASPxSpinEdit ID="spinLookback" runat="server" /></td></tr>
              <tr><td><dx:ASPxLabel ID="ASPxlblSchedulerErrorEmail" runat="server" Text="Scheduler error e-mail" /></td>
                <td><dx:ASPxTextBox ID="ASPxtxtScheduleErrorEmail" runat="server" /></td></tr>
              <tr><td><dx:ASPxLabel ID="ASPxlbl" runat="server" Text="Nightly cleanup" /></td>
                <td><dx:ASPxRadioButtonList ID="ASPxrdoNightlyCleanup" runat="server">
                  <Items><dx:ListEditItem Text="On" Value="on" /><dx:ListEditItem Text="Off" Value="off" /></Items>
                </dx:ASPxRadioButtonList> <dx:ASPxTimeEdit ID="ASPxtimeNightlyCleanup" runat="server" /></td></tr>
              <tr><td><dx:ASPxLabel ID="ASPxlblNextRunDate" runat="server" Text="Next run dates" /></td>
                <td><dx:ASPxButton ID="btnNextRunDate" runat="server" Text="Recalculate" CausesValidation="false" /></td></tr>
            </table>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="E-mail">
        <ContentCollection>
          <dx:ContentControl ID="ContentControl1" runat="server">
            <table>
              <tr><td><dx:ASPxLabel ID="ASPxlblErrorEmailAddress" runat="server" Text="Error e-mail addresses" /></td>
                <td><dx:ASPxTextBox ID="ASPxtxtErrorEmailAddress" runat="server" /></td></tr>
              <tr><td><dx:ASPxLabel ID="ASPxlblEmailOneAtATime" runat="server" Text="Send e-mails one at a time" /></td>
                <td><dx:ASPxCheckBox ID="ASPxchkEmailOneAtATime" runat="server" /></td></tr>
              <tr><td><dx:ASPxLabel ID="ASPxlblTestEmailSettings" runat="server" Text="Test the e-mail settings" /></td>
                <td><dx:ASPxTextBox ID="ASPxtxtEmailTestAddress" runat="server" />
                  <dx:ASPxButton ID="ASPxbtnTestEmail" runat="server" Text="Send test" CausesValidation="false" />
                  <dx:ASPxLabel ID="ASPxlblEmailTestResults" runat="server" /></td></tr>
            </table>
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="Logs">
        <ContentCollection>
          <dx:ContentControl ID="tabLogs" runat="server">
            <dx:ASPxCheckBox ID="ASPxchkEnableTraceLog" runat="server" Text="Enable the trace log" /><br />
            <dx:ASPxCheckBox ID="ASPxchkEnableSchedulerLog" runat="server" Text="Enable the scheduler log" /><br />
            <dx:ASPxLabel ID="ASPxlblFTPLog" runat="server" Text="FTP log" />
            <dx:ASPxComboBox ID="ASPxcboFTPLog" runat="server">
              <Items>
                <dx:ListEditItem Text="Off" Value="off" /><dx:ListEditItem Text="Fatal" Value="fatal" /><dx:ListEditItem Text="Error" Value="error" />
                <dx:ListEditItem Text="Warning" Value="warning" /><dx:ListEditItem Text="Information" Value="information" /><dx:ListEditItem Text="Debug" Value="debug" />
              </Items>
            </dx:ASPxComboBox><br />
            <dx:ASPxButton ID="ASPxbtnPurgeCache" runat="server" Text="Purge cache" CausesValidation="false" />
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
      <dx:TabPage Text="License">
        <ContentCollection>
          <dx:ContentControl ID="tabLicense" runat="server">
            <dx:ASPxLabel ID="lblLicenseKey" runat="server" Text="Product key" />
            <dx:ASPxTextBox ID="ASPxtxtProductKey" runat="server" />
          </dx:ContentControl>
        </ContentCollection>
      </dx:TabPage>
    </TabPages>
  </dx:ASPxPageControl>
  <p><dx:ASPxButton ID="ASPxbtnSave" runat="server" Text="Save" /> <dx:ASPxButton ID="ASPxbtnCancel" runat="server" Text="Cancel" CausesValidation="false" /></p>
</form>
</body>
</html>
