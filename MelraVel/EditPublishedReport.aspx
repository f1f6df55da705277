<%@ Page AutoEventWireup="false" Inherits="MelraVel.EditPublishedReport" Title="Publish Document" %>
<html>
<head runat="server"><title>Publish Document</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2><asp:Label ID="lblDocName" runat="server" /></h2>
  <asp:Label ID="lblValidationSummaryTop" runat="server" Visible="false" />
  <dx:ASPxPageControl ID="ASPxPageControl1" runat="server" ActiveTabIndex="0">
    <TabPages>
      <dx:TabPage Text="Description"><ContentCollection><dx:ContentControl ID="ContentControlDescription" runat="server">
        <table>
          <tr><td>Document ID</td><td><asp:Label ID="lblDocumentID" runat="server" /></td></tr>
          <tr><td>Document Type</td><td>
            <asp:DropDownList ID="ddlDocumentType" runat="server" AutoPostBack="true">
              <asp:ListItem Value="Crystal Report" Text="Crystal Report (.rpt)" />
              <asp:ListItem Value="Dorveno Report" Text="Report (.repx)" />
              <asp:ListItem Value="Word" Text="Word (.doc, .docx)" />
              <asp:ListItem Value="Excel" Text="Excel (.xls, .xlsx)" />
              <asp:ListItem Value="Acrobat" Text="Acrobat (.pdf)" />
              <asp:ListItem Value="PowerPoint" Text="PowerPoint (.ppt, .pptx)" />
              <asp:ListItem Value="Hyperlink" Text="Hyperlink" />
            </asp:DropDownList></td></tr>
          <tr><td>Title</td><td><asp:TextBox ID="txtTitle" runat="server" />
            <asp:RequiredFieldValidator ID="ctlTitleValidator" runat="server" ControlToValidate="txtTitle" Display="Dynamic" ErrorMessage="* Title is required." /></td></tr>
          <tr><td>Description</td><td><asp:TextBox ID="txtDescription" runat="server" Columns="60" />
            <asp:RequiredFieldValidator ID="ctlDescriptionValidator" runat="server" ControlToValidate="txtDescription" Display="Dynamic" ErrorMessage="* Description is required." /></td></tr>
          <tr id="rowDefaultViewer" runat="server"><td>Default Viewer</td><td>
            <asp:RadioButton ID="optViewerCR" runat="server" GroupName="DefaultViewer" Text="Crystal Web Viewer" AutoPostBack="true" />
            <asp:RadioButton ID="optViewerPDF" runat="server" GroupName="DefaultViewer" Text="PDF" AutoPostBack="true" /></td></tr>
          <tr><td>Active</td><td><asp:CheckBox ID="chkActive" runat="server" /></td></tr>
          <tr><td>Author</td><td><asp:TextBox ID="txtAuthor" runat="server" />
            <asp:RequiredFieldValidator ID="ctlAuthorValidator" runat="server" ControlToValidate="txtAuthor" Display="Dynamic" ErrorMessage="* Author is required." /></td></tr>
          <tr><td>Author Contact</td><td><asp:TextBox ID="txtAuthorContact" runat="server" />
            <asp:RequiredFieldValidator ID="ctlAuthorContactValidator" runat="server" ControlToValidate="txtAuthorContact" Display="Dynamic" ErrorMessage="* Author contact is required." /></td></tr>
          <tr><td colspan="2"><asp:Label ID="lblModified" runat="server" /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Folder"><ContentCollection><dx:ContentControl ID="ContentControlFolder" runat="server">
        <table>
          <tr><td>Folder</td><td><telerik:RadTreeView ID="RadTreeFolders" runat="server" CheckBoxes="true" />
            <asp:CustomValidator ID="ctlFolderSelected" runat="server" OnServerValidate="ValidateFolder" Display="Dynamic" ErrorMessage="* Select a folder." /></td></tr>
          <tr id="rowCurrentFolder" runat="server"><td>Current File</td><td><asp:TextBox ID="txtFile" runat="server" ReadOnly="true" /></td></tr>
          <tr><td id="cellSubmitFile" runat="server">Submit File</td><td>
            <input type="file" id="txtUploadedReport" runat="server" />
            <asp:TextBox ID="txtHyperlinkAddress" runat="server" Visible="false" />
            <input type="hidden" id="ctlConfirmFileReplace" runat="server" />
            <asp:CustomValidator ID="ctlValidateUploadedReport" runat="server" OnServerValidate="ValidateHasReportFile" Display="Dynamic" ErrorMessage="* Select a file to upload." />
            <asp:CustomValidator ID="ctlValidateFileType" runat="server" OnServerValidate="ValidateFileType" Display="Dynamic" ErrorMessage="* Wrong file type." />
            <asp:CustomValidator ID="ctlDuplicateFile" runat="server" OnServerValidate="ValidateUniqueFile" Display="Dynamic" ErrorMessage="* The file already exists in the folder." /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Send To"><ContentCollection><dx:ContentControl ID="ContentControl1" runat="server">
        <table>
          <tr><td>Send to File</td><td><asp:CheckBox ID="chkSendToFile" runat="server" /></td></tr>
          <tr><td>Output Type</td><td><asp:DropDownList ID="ddlSendToFileOutputType" runat="server">
            <asp:ListItem Value="2" Text="PDF" /><asp:ListItem Value="3" Text="Excel" /><asp:ListItem Value="9" Text="Excel (data only)" />
            <asp:ListItem Value="6" Text="Word" /><asp:ListItem Value="4" Text="CSV" /><asp:ListItem Value="5" Text="Text" /><asp:ListItem Value="7" Text="Tab separated text" />
            <asp:ListItem Value="8" Text="Rich text" /><asp:ListItem Value="10" Text="Editable rich text" /><asp:ListItem Value="1" Text="Crystal Report" /></asp:DropDownList></td></tr>
          <tr><td>Folder</td><td><asp:DropDownList ID="ddlSendToFileLocation" runat="server" DataTextField="FolderPath" DataValueField="FolderPath" />
            or <asp:TextBox ID="txtSendToFileLocation" runat="server" /></td></tr>
          <tr><td>File Name</td><td><asp:TextBox ID="txtSendToFileName" runat="server" />
            <dx:ASPxRadioButton ID="radioFileNameOverwrite" runat="server" GroupName="FileNameOptions" Text="Overwrite" />
            <dx:ASPxRadioButton ID="radioFileNameAppend" runat="server" GroupName="FileNameOptions" Text="Append date and time" /></td></tr>
          <tr><td>Send to E-mail</td><td><asp:CheckBox ID="chkSendToEmail" runat="server" /></td></tr>
          <tr><td>Output Type</td><td><asp:DropDownList ID="ddlSendToEmailOutputType" runat="server">
            <asp:ListItem Value="2" Text="PDF" /><asp:ListItem Value="3" Text="Excel" /><asp:ListItem Value="9" Text="Excel (data only)" />
            <asp:ListItem Value="6" Text="Word" /><asp:ListItem Value="4" Text="CSV" /><asp:ListItem Value="5" Text="Text" /><asp:ListItem Value="7" Text="Tab separated text" />
            <asp:ListItem Value="8" Text="Rich text" /><asp:ListItem Value="10" Text="Editable rich text" /><asp:ListItem Value="1" Text="Crystal Report" /></asp:DropDownList></td></tr>
          <tr><td>From</td><td><asp:TextBox ID="txtMailFrom" runat="server" /></td></tr>
          <tr><td>To</td><td><asp:TextBox ID="txtSendToEmail" runat="server" /></td></tr>
          <tr><td>Subject</td><td><asp:TextBox ID="txtMailSubject" runat="server" /></td></tr>
          <tr><td>Message</td><td><asp:TextBox ID="txtMailMessage" runat="server" Columns="60" /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Viewer Options"><ContentCollection><dx:ContentControl ID="ContentControl2" runat="server">
        <table>
          <tr><td>Print</td><td><dx:ASPxComboBox ID="ASPxcboViewerPrint" runat="server"><Items>
            <dx:ListEditItem Text="Global setting" Value="global" Selected="true" /><dx:ListEditItem Text="Yes" Value="yes" /><dx:ListEditItem Text="No" Value="no" /></Items></dx:ASPxComboBox></td></tr>
          <tr><td>Export</td><td><dx:ASPxComboBox ID="ASPxcboViewerExport" runat="server"><Items>
            <dx:ListEditItem Text="Global setting" Value="global" Selected="true" /><dx:ListEditItem Text="Yes" Value="yes" /><dx:ListEditItem Text="No" Value="no" /></Items></dx:ASPxComboBox></td></tr>
          <tr><td>Refresh</td><td><dx:ASPxComboBox ID="ASPxcboViewerRefresh" runat="server"><Items>
            <dx:ListEditItem Text="Global setting" Value="global" Selected="true" /><dx:ListEditItem Text="Yes" Value="yes" /><dx:ListEditItem Text="No" Value="no" /></Items></dx:ASPxComboBox></td></tr>
          <tr><td>Search</td><td><dx:ASPxComboBox ID="ASPxcboViewerSearch" runat="server"><Items>
            <dx:ListEditItem Text="Global setting" Value="global" Selected="true" /><dx:ListEditItem Text="Yes" Value="yes" /><dx:ListEditItem Text="No" Value="no" /></Items></dx:ASPxComboBox></td></tr>
          <tr><td>Home Page Viewer</td><td><dx:ASPxComboBox ID="ASPxcboHomePageViewer" runat="server"><Items>
            <dx:ListEditItem Text="Global setting" Value="global" Selected="true" /><dx:ListEditItem Text="Yes" Value="yes" /><dx:ListEditItem Text="No" Value="no" /></Items></dx:ASPxComboBox></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Dynamic Parameters"><ContentCollection><dx:ContentControl ID="ContentControl3" runat="server">
        <a id="ctlAddLink" runat="server">Add a dynamic parameter</a>
        <asp:ObjectDataSource ID="dataDynamicParameter" runat="server" TypeName="FenreNix.DynamicParameter"
            SelectMethod="GetDynamicParametersByReportID" DeleteMethod="DeleteDynamicParameterByID">
          <SelectParameters><asp:QueryStringParameter Name="reportID" QueryStringField="ReportId" Type="Int32" DefaultValue="0" /></SelectParameters>
          <DeleteParameters><asp:Parameter Name="ID" Type="Int32" /></DeleteParameters>
        </asp:ObjectDataSource>
        <dx:ASPxGridView ID="gridDynamicParameters" runat="server" KeyFieldName="ID" DataSourceID="dataDynamicParameter">
          <Columns>
            <dx:GridViewDataColumn FieldName="ParameterName" Caption="Parameter" />
            <dx:GridViewDataColumn FieldName="LookupSQL" Caption="Pick-list SQL" />
            <dx:GridViewCommandColumn ShowDeleteButton="true">
              <CustomButtons><dx:GridViewCommandColumnCustomButton ID="btnEditDynamicParam" Text="Edit" /></CustomButtons>
            </dx:GridViewCommandColumn>
          </Columns>
        </dx:ASPxGridView>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Data Connection"><ContentCollection><dx:ContentControl ID="ContentControl4" runat="server">
        <table>
          <tr><td id="cellConnectionTypes" runat="server"><asp:ListBox ID="lstReportConnections" runat="server" AutoPostBack="true" /></td>
              <td id="cellConnectionName" runat="server"></td></tr>
          <tr><td colspan="2"><dx:ASPxCheckBox ID="ASPxchkUseLoginforConnection" runat="server" Text="Use the login for the database connection" /></td></tr>
          <tr><td>Alternate Login</td><td><asp:TextBox ID="txtDBLogin" runat="server" /></td></tr>
          <tr><td>Alternate Password</td><td><asp:TextBox ID="txtDBPassword" runat="server" /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Direct Link"><ContentCollection><dx:ContentControl ID="ContentControl5" runat="server">
        <table>
          <tr><td>Direct link active</td><td><asp:DropDownList ID="ddlRSExpressActive" runat="server">
            <asp:ListItem Value="global" Text="Global setting" /><asp:ListItem Value="yes" Text="Yes" /><asp:ListItem Value="no" Text="No" /></asp:DropDownList></td></tr>
          <tr><td>Key</td><td><asp:Label ID="lblRSExpressKey" runat="server" /> <asp:Button ID="btnCreateUniqueKey" runat="server" Text="New Key" CausesValidation="false" /></td></tr>
          <tr><td>Link</td><td><asp:Label ID="lblRSExpressQuerystring" runat="server" /></td></tr>
        </table>
      </dx:ContentControl></ContentCollection></dx:TabPage>

      <dx:TabPage Text="Usage"><ContentCollection><dx:ContentControl ID="ContentControl6" runat="server">
        <p>Total runs: <asp:Label ID="lblTotalRuns" runat="server" /> Last run: <asp:Label ID="lblLastRun" runat="server" /></p>
        <asp:HiddenField ID="hideCurrentUserID" runat="server" />
        <asp:ObjectDataSource ID="dataDocumentsHistory" runat="server" TypeName="FenreNix.DocumentUsage" SelectMethod="GetLastRunList">
          <SelectParameters>
            <asp:QueryStringParameter Name="documentID" QueryStringField="ReportId" Type="Int32" DefaultValue="0" />
            <asp:ControlParameter Name="userID" ControlID="hideCurrentUserID" PropertyName="Value" Type="Int32" DefaultValue="0" />
          </SelectParameters>
        </asp:ObjectDataSource>
        <dx:ASPxGridView ID="gridDocumentsHistory" runat="server" DataSourceID="dataDocumentsHistory">
          <Columns>
            <dx:GridViewDataColumn FieldName="FirstName" /><dx:GridViewDataColumn FieldName="LastName" />
            <dx:GridViewDataColumn FieldName="Email" /><dx:GridViewDataColumn FieldName="RunDate" Caption="Run Date" />
          </Columns>
        </dx:ASPxGridView>
        <asp:ObjectDataSource ID="dataTopUsers" runat="server" TypeName="FenreNix.DocumentUsage" SelectMethod="GetDocumentUserList">
          <SelectParameters>
            <asp:QueryStringParameter Name="documentID" QueryStringField="ReportId" Type="Int32" DefaultValue="0" />
            <asp:ControlParameter Name="userID" ControlID="hideCurrentUserID" PropertyName="Value" Type="Int32" DefaultValue="0" />
          </SelectParameters>
        </asp:ObjectDataSource>
        <dx:ASPxGridView ID="gridTopUsers" runat="server" DataSourceID="dataTopUsers">
          <Columns>
            <dx:GridViewDataColumn FieldName="FirstName" /><dx:GridViewDataColumn FieldName="LastName" />
            <dx:GridViewDataColumn FieldName="CountOfRunDate" Caption="Runs" /><dx:GridViewDataColumn FieldName="MaxOfRunDate" Caption="Last Run" />
          </Columns>
        </dx:ASPxGridView>
      </dx:ContentControl></ContentCollection></dx:TabPage>
    </TabPages>
  </dx:ASPxPageControl>
  <p>
    <asp:Button ID="btnSave" runat="server" Text="Save" />
    <asp:Button ID="ctlCancel" runat="server" Text="Cancel" CausesValidation="false" />
    <asp:TextBox ID="txtReportId" runat="server" style="display:none" />
  </p>
  <asp:ValidationSummary ID="ctlValidationSummary" runat="server" />
  <asp:Label ID="lblValidationSummary" runat="server" Visible="false" />
</form>
</body>
</html>
