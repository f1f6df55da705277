<%@ Page AutoEventWireup="false" Inherits="MelraVel.Home" Title="Home" %>
<html>
<head id="Head1" runat="server"><title>Home</title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:UpdateProgress ID="UpdateProgress1" runat="server"><ProgressTemplate>Loading...</ProgressTemplate></asp:UpdateProgress>
<p><asp:Label ID="lblMessages" runat="server" /><asp:Label ID="lblUserID" runat="server" Style="display:none" /></p>
<dx:ASPxCallbackPanel ID="callbackPanel" runat="server">
<table><tr>
<td valign="top">
  <dx:ASPxRoundPanel ID="ASPxRoundPanel1" runat="server" HeaderText="Documents">
    <dx:ASPxTextBox ID="aspxtxtSearch" runat="server" /> <dx:ASPxButton ID="aspxbtnSearch" runat="server" Text="Search" />
    <telerik:RadTreeView ID="RadTreeFolders" runat="server">
      <ContextMenus>
        <telerik:RadTreeViewContextMenu ID="Folder" runat="server"><Items>
          <telerik:RadMenuItem Text="New Folder" Value="New Folder" /><telerik:RadMenuItem Text="Edit Folder" Value="Edit Folder" />
          <telerik:RadMenuItem Text="Delete Folder" Value="Delete Folder" /><telerik:RadMenuItem Text="New Document" Value="New Document" />
        </Items></telerik:RadTreeViewContextMenu>
        <telerik:RadTreeViewContextMenu ID="DocumentUser" runat="server"><Items>
          <telerik:RadMenuItem Text="Run Document" Value="Run Document" />
        </Items></telerik:RadTreeViewContextMenu>
        <telerik:RadTreeViewContextMenu ID="DocumentScheduler" runat="server"><Items>
          <telerik:RadMenuItem Text="Run Document" Value="Run Document" /><telerik:RadMenuItem Text="New Schedule" Value="New Schedule" />
        </Items></telerik:RadTreeViewContextMenu>
        <telerik:RadTreeViewContextMenu ID="DocumentPublisher" runat="server"><Items>
          <telerik:RadMenuItem Text="Run Document" Value="Run Document" /><telerik:RadMenuItem Text="Edit Document" Value="Edit Document" />
          <telerik:RadMenuItem Text="Move Document" Value="Move Document" /><telerik:RadMenuItem Text="Delete Document" Value="Delete Document" />
          <telerik:RadMenuItem Text="New Document" Value="New Document" />
        </Items></telerik:RadTreeViewContextMenu>
        <telerik:RadTreeViewContextMenu ID="DocumentPublisherScheduler" runat="server"><Items>
          <telerik:RadMenuItem Text="Run Document" Value="Run Document" /><telerik:RadMenuItem Text="Edit Document" Value="Edit Document" />
          <telerik:RadMenuItem Text="Move Document" Value="Move Document" /><telerik:RadMenuItem Text="Delete Document" Value="Delete Document" />
          <telerik:RadMenuItem Text="New Document" Value="New Document" /><telerik:RadMenuItem Text="New Schedule" Value="New Schedule" />
        </Items></telerik:RadTreeViewContextMenu>
        <telerik:RadTreeViewContextMenu ID="DocumentAdmin" runat="server"><Items>
          <telerik:RadMenuItem Text="Run Document" Value="Run Document" /><telerik:RadMenuItem Text="Edit Document" Value="Edit Document" />
          <telerik:RadMenuItem Text="Move Document" Value="Move Document" /><telerik:RadMenuItem Text="Delete Document" Value="Delete Document" />
          <telerik:RadMenuItem Text="New Document" Value="New Document" /><telerik:RadMenuItem Text="New Schedule" Value="New Schedule" />
        </Items></telerik:RadTreeViewContextMenu>
      </ContextMenus>
    </telerik:RadTreeView>
  </dx:ASPxRoundPanel>
</td>
<td valign="top">
<dx:ASPxPageControl ID="ASPxPageControl1" runat="server" ActiveTabIndex="0">
<TabPages>
<dx:TabPage Text="Home"><ContentCollection><dx:ContentControl ID="tabGeneral" runat="server">
  <div id="dorvenoHome" runat="server">
    <dx:ASPxRoundPanel ID="panelHome" runat="server" HeaderText="Home">
      <asp:Label ID="lblHomeMessage" runat="server" />
      <div id="EditRootFolder" runat="server"><asp:ImageButton ID="imgbtnRootFolderEdit" runat="server" AlternateText="Edit Root Folder" /> <asp:HyperLink ID="linkRootFolderEdit" runat="server" Text="Edit Root Folder" /></div>
      <div id="RSNewFolder" runat="server"><asp:ImageButton ID="imgbtnFolder" runat="server" AlternateText="New Folder" PostBackUrl="EditFolders.aspx?Mode=A" /> <asp:HyperLink ID="linkFolder" runat="server" Text="New Folder" NavigateUrl="EditFolders.aspx?Mode=A" /></div>
      <div id="RSNewDocument" runat="server"><asp:ImageButton ID="imgbtnPublish" runat="server" AlternateText="Publish Document" /> <asp:HyperLink ID="linkPublish" runat="server" Text="Publish Document" /></div>
      <div id="RSNewSchedule" runat="server"><asp:ImageButton ID="imgbtnSchedule" runat="server" AlternateText="New Schedule" PostBackUrl="EditSchedule.aspx?Mode=A" /> <asp:HyperLink ID="linkSchedule" runat="server" Text="New Schedule" NavigateUrl="EditSchedule.aspx?Mode=A" /></div>
    </dx:ASPxRoundPanel>
  </div>
  <div id="myDocuments" runat="server">
    <dx:ASPxRoundPanel ID="panelMyDocuments" runat="server" HeaderText="My Documents">
      <asp:Label ID="lblMyDocumentsDesc" runat="server" Text="Your favourite documents" />
      <asp:Repeater ID="repeaterFavorites" runat="server">
        <ItemTemplate><div class="favorite" style='<%# SetRowVisibility(Eval("DocumentActive").ToString()) %>'>
          <asp:ImageButton ID="imgbtnRunFav" runat="server" CommandName="RunFavImage" CommandArgument='<%# Eval("DocumentID") %>' AlternateText="Run" />
          <asp:LinkButton ID="lnkbtnRunFav" runat="server" CommandName="RunFavLink" CommandArgument='<%# Eval("DocumentID") %>' Text='<%# HttpUtility.HtmlEncode(Eval("DocumentTitle")) %>' />
          <asp:LinkButton ID="lnkbtnDeleteFav" runat="server" CommandName="DeleteFav" CommandArgument='<%# Eval("ID") %>' Text="Remove Favorite" />
        </div></ItemTemplate>
      </asp:Repeater>
    </dx:ASPxRoundPanel>
  </div>
  <div id="folderHome" runat="server">
    <dx:ASPxRoundPanel ID="panelFolder" runat="server" HeaderText="Folder">
      <asp:Label ID="lblFolderDescription" runat="server" />
      <asp:Repeater ID="repeaterFolderDocuments" runat="server">
        <ItemTemplate><div class="folderDocument" style='<%# SetRowVisibility(Eval("Active").ToString()) %>'>
          <asp:ImageButton ID="imgbtnRunFolderDoc" runat="server" CommandName="RunFolderImage" CommandArgument='<%# Eval("ReportID") %>' AlternateText="Run" />
          <asp:LinkButton ID="lnkbtnRunFolderDoc" runat="server" CommandName="RunFolderLink" CommandArgument='<%# Eval("ReportID") %>' Text='<%# HttpUtility.HtmlEncode(Eval("Title")) %>' />
          <%# HttpUtility.HtmlEncode(Eval("Description")) %>
        </div></ItemTemplate>
      </asp:Repeater>
      <div id="EditFolder" runat="server"><asp:ImageButton ID="imgbtnFolderEdit" runat="server" AlternateText="Edit Folder" /> <asp:HyperLink ID="linkFolderEdit" runat="server" Text="Edit Folder" /></div>
      <div id="DeleteFolder" runat="server"><asp:ImageButton ID="imgbtnFolderDelete" runat="server" CommandName="Delete" AlternateText="Delete Folder" /> <asp:LinkButton ID="linkbtnFolderDelete" runat="server" CommandName="Delete" Text="Delete Folder" /></div>
      <div id="NewFolder" runat="server"><asp:ImageButton ID="imgbtnFolderNewFolder" runat="server" AlternateText="New Folder" PostBackUrl="EditFolders.aspx?Mode=A" /> <asp:HyperLink ID="linkFolderNewFolder" runat="server" Text="New Folder" NavigateUrl="EditFolders.aspx?Mode=A" /></div>
      <div id="PublishDocument" runat="server"><asp:ImageButton ID="imgbtnFolderPublish" runat="server" AlternateText="Publish Document" /> <asp:HyperLink ID="linkFolderPublish" runat="server" Text="Publish Document" /></div>
      <div id="ScheduleDocument" runat="server"><asp:ImageButton ID="imgbtnFolderSchedule" runat="server" AlternateText="New Schedule" PostBackUrl="EditSchedule.aspx?Mode=A" /> <asp:HyperLink ID="linkFolderSchedule" runat="server" Text="New Schedule" NavigateUrl="EditSchedule.aspx?Mode=A" /></div>
    </dx:ASPxRoundPanel>
  </div>
  <div id="documentActions" runat="server">
    <dx:ASPxRoundPanel ID="panelDocumentActions" runat="server" HeaderText="Document Actions">
      <span id="runDocImg" runat="server"></span><asp:ImageButton ID="imgbtnRunDoc" runat="server" AlternateText="Run" />
      <span id="runDoc" runat="server"></span><asp:LinkButton ID="lnkbtnRunDoc" runat="server" Text="Run Report" />
      <span id="crViewerOptions" runat="server">Viewer:
        <asp:DropDownList ID="ddlViewer" runat="server">
          <asp:ListItem Text="Web Viewer" Value="web" /><asp:ListItem Text="PDF" Value="pdf" />
          <asp:ListItem Text="Excel" Value="excel" /><asp:ListItem Text="Excel Workbook" Value="excelworkbook" />
          <asp:ListItem Text="Excel Data Only" Value="exceldata" /><asp:ListItem Text="CSV" Value="csv" />
          <asp:ListItem Text="Rich Text" Value="rtf" /><asp:ListItem Text="Editable Rich Text" Value="editablertf" />
          <asp:ListItem Text="Text" Value="text" /><asp:ListItem Text="Tab Separated Text" Value="tab" />
          <asp:ListItem Text="Word" Value="word" />
        </asp:DropDownList></span>
      <asp:ImageButton ID="imgbtnAddFavorite" runat="server" AlternateText="Add to Favorites" />
    </dx:ASPxRoundPanel>
  </div>
  <div id="documentMetrics" runat="server">
    <dx:ASPxRoundPanel ID="panelDocumentMetrics" runat="server" HeaderText="Document Details">
      <asp:Label ID="lblDescription" runat="server" />
    </dx:ASPxRoundPanel>
  </div>
  <div id="documentSchedules" runat="server">
    <dx:ASPxRoundPanel ID="panelDocumentSchedule" runat="server" HeaderText="Schedules">
      <asp:Label ID="lblSchedule" runat="server" />
      <asp:ImageButton ID="imgbtnDocumentSchedule" runat="server" AlternateText="New Schedule" /> <asp:HyperLink ID="linkDocumentSchedule" runat="server" Text="New Schedule" />
    </dx:ASPxRoundPanel>
  </div>
  <div id="documentMaintenance" runat="server">
    <dx:ASPxRoundPanel ID="panelDocumentMaintenance" runat="server" HeaderText="Document Maintenance">
      <asp:ImageButton ID="imgbtnDocMaintPublish" runat="server" AlternateText="Publish Document" /> <asp:HyperLink ID="linkDocumentPublish" runat="server" Text="Publish Document" />
      <asp:ImageButton ID="imgbtnEdit" runat="server" AlternateText="Edit Document" /> <asp:HyperLink ID="linkEdit" runat="server" Text="Edit Document" />
      <asp:ImageButton ID="imgbtnDesign" runat="server" AlternateText="Design Report" /> <asp:HyperLink ID="linkDesign" runat="server" Text="Design Report" />
      <asp:ImageButton ID="imgbtnMove" runat="server" AlternateText="Move Document" /> <asp:HyperLink ID="linkMove" runat="server" Text="Move Document" />
      <asp:ImageButton ID="imgbtnDeleteDoc" runat="server" AlternateText="Delete Document" /> <asp:LinkButton ID="linkbtnDeleteDoc" runat="server" CommandName="Delete" Text="Delete Document" />
    </dx:ASPxRoundPanel>
  </div>
  <div id="documentSearch" runat="server">
    <dx:ASPxRoundPanel ID="ASPxRoundPanel2" runat="server" HeaderText="Search Results">
      <asp:Repeater ID="repeaterSearch" runat="server">
        <ItemTemplate><div class="searchResult" style='<%# SetRowVisibility(Eval("Active").ToString()) %>'>
          <asp:ImageButton ID="imgbtnRunSearch" runat="server" CommandName="RunSearchImage" CommandArgument='<%# Eval("ReportID") %>' AlternateText="Run" />
          <asp:LinkButton ID="lnkbtnRunSearch" runat="server" CommandName="RunSearchLink" CommandArgument='<%# Eval("ReportID") %>' Text='<%# HttpUtility.HtmlEncode(Eval("Title")) %>' />
          <%# HttpUtility.HtmlEncode(Eval("FullFolderPath")) %>
        </div></ItemTemplate>
      </asp:Repeater>
    </dx:ASPxRoundPanel>
  </div>
</dx:ContentControl></ContentCollection></dx:TabPage>
<dx:TabPage Text="Favorites" ClientVisible="false"><ContentCollection><dx:ContentControl ID="tabcontentFavorites" runat="server">
  <div id="FavoritesHome" runat="server"><div id="MyFavoritesHome" runat="server">
    <h3><asp:Label ID="lblFavoritesTitle" runat="server" Text="My Favorites" /></h3>
    <asp:Label ID="lblFavoritesDescription" runat="server" />
    <asp:Repeater ID="repeaterFavoritesHome" runat="server">
      <ItemTemplate><div class="favorite" style='<%# SetRowVisibility(Eval("DocumentActive").ToString()) %>'>
        <asp:ImageButton ID="imgbtnRunFav" runat="server" CommandName="RunFavImage" CommandArgument='<%# Eval("DocumentID") %>' AlternateText="Run" />
        <asp:LinkButton ID="lnkbtnRunFav" runat="server" CommandName="RunFavLink" CommandArgument='<%# Eval("DocumentID") %>' Text='<%# HttpUtility.HtmlEncode(Eval("DocumentTitle")) %>' />
        <asp:LinkButton ID="lnkbtnDeleteFav" runat="server" CommandName="DeleteFav" CommandArgument='<%# Eval("ID") %>' Text="Remove Favorite" />
      </div></ItemTemplate>
    </asp:Repeater>
  </div></div>
</dx:ContentControl></ContentCollection></dx:TabPage>
<dx:TabPage Text="Empty Report 1" ClientVisible="false"><ContentCollection><dx:ContentControl ID="tabcontentReport1" runat="server">
  <div id="report1" runat="server">
    <dx:ASPxButton ID="aspxbtnReportRefresh1" runat="server" Text="Refresh" /> <dx:ASPxButton ID="aspxbtnCustomExport1" runat="server" Text="Export" AutoPostBack="false"><ClientSideEvents Click="function(s, e) { window.open('CRViewerPDF.aspx?DocID=' + document.getElementById('hideDocID1').value + '&viewer=pdf&paramType=CR', '_blank'); }" /></dx:ASPxButton> <dx:ASPxButton ID="aspxbtnCloseReport1" runat="server" Text="Close" />
    <asp:HiddenField ID="hideDocID1" runat="server" />
    <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
  </div>
</dx:ContentControl></ContentCollection></dx:TabPage>
<dx:TabPage Text="Empty Report 2" ClientVisible="false"><ContentCollection><dx:ContentControl ID="tabcontentReport2" runat="server">
  <div id="report2" runat="server">
    <dx:ASPxButton ID="aspxbtnReportRefresh2" runat="server" Text="Refresh" /> <dx:ASPxButton ID="aspxbtnCustomExport2" runat="server" Text="Export" AutoPostBack="false"><ClientSideEvents Click="function(s, e) { window.open('CRViewerPDF.aspx?DocID=' + document.getElementById('hideDocID2').value + '&viewer=pdf&paramType=CR', '_blank'); }" /></dx:ASPxButton> <dx:ASPxButton ID="aspxbtnCloseReport2" runat="server" Text="Close" />
    <asp:HiddenField ID="hideDocID2" runat="server" />
    <CR:CrystalReportViewer ID="CrystalReportViewer2" runat="server" />
  </div>
</dx:ContentControl></ContentCollection></dx:TabPage>
<dx:TabPage Text="Empty Report 3" ClientVisible="false"><ContentCollection><dx:ContentControl ID="tabcontentReport3" runat="server">
  <dx:ASPxButton ID="aspxbtnReportRefresh3" runat="server" Text="Refresh" /> <dx:ASPxButton ID="aspxbtnCustomExport3" runat="server" Text="Export" AutoPostBack="false"><ClientSideEvents Click="function(s, e) { window.open('CRViewerPDF.aspx?DocID=' + document.getElementById('HideDocID3').value + '&viewer=pdf&paramType=CR', '_blank'); }" /></dx:ASPxButton> <dx:ASPxButton ID="aspxbtnCloseReport3" runat="server" Text="Close" />
  <asp:HiddenField ID="HideDocID3" runat="server" />
  <CR:CrystalReportViewer ID="CrystalReportViewer3" runat="server" />
</dx:ContentControl></ContentCollection></dx:TabPage>
<dx:TabPage Text="Empty Report 4" ClientVisible="false"><ContentCollection><dx:ContentControl ID="tabcontentReport4" runat="server">
  <dx:ASPxButton ID="aspxbtnReportRefresh4" runat="server" Text="Refresh" /> <dx:ASPxButton ID="aspxbtnCustomExport4" runat="server" Text="Export" AutoPostBack="false"><ClientSideEvents Click="function(s, e) { window.open('CRViewerPDF.aspx?DocID=' + document.getElementById('HideDocID4').value + '&viewer=pdf&paramType=CR', '_blank'); }" /></dx:ASPxButton> <dx:ASPxButton ID="aspxbtnCloseReport4" runat="server" Text="Close" />
  <asp:HiddenField ID="HideDocID4" runat="server" />
  <CR:CrystalReportViewer ID="CrystalReportViewer4" runat="server" />
</dx:ContentControl></ContentCollection></dx:TabPage>
<dx:TabPage Text="Empty Report 5" ClientVisible="false"><ContentCollection><dx:ContentControl ID="tabcontentReport5" runat="server">
  <dx:ASPxButton ID="aspxbtnReportRefresh5" runat="server" Text="Refresh" /> <dx:ASPxButton ID="aspxbtnCustomExport5" runat="server" Text="Export" AutoPostBack="false"><ClientSideEvents Click="function(s, e) { window.open('CRViewerPDF.aspx?DocID=' + document.getElementById('HideDocID5').value + '&viewer=pdf&paramType=CR', '_blank'); }" /></dx:ASPxButton> <dx:ASPxButton ID="aspxbtnCloseReport5" runat="server" Text="Close" />
  <asp:HiddenField ID="HideDocID5" runat="server" />
  <CR:CrystalReportViewer ID="CrystalReportViewer5" runat="server" />
</dx:ContentControl></ContentCollection></dx:TabPage>
<dx:TabPage Text="Empty RS Report 1" ClientVisible="false"><ContentCollection><dx:ContentControl ID="tabcontentRSReport1" runat="server">
  <dx:ASPxButton ID="aspxbtnCloseRSReport1" runat="server" Text="Close" />
  <asp:HiddenField ID="hideDocID6" runat="server" />
  <dx:ASPxWebDocumentViewer ID="webreportViewer1" runat="server" />
</dx:ContentControl></ContentCollection></dx:TabPage>
<dx:TabPage Text="Empty RS Report 2" ClientVisible="false"><ContentCollection><dx:ContentControl ID="tabcontentRSReport2" runat="server">
  <dx:ASPxButton ID="aspxbtnCloseRSReport2" runat="server" Text="Close" />
  <asp:HiddenField ID="hideDocID7" runat="server" />
  <dx:ASPxWebDocumentViewer ID="webreportViewer2" runat="server" />
</dx:ContentControl></ContentCollection></dx:TabPage>
<dx:TabPage Text="Empty Excel 1" ClientVisible="false"><ContentCollection><dx:ContentControl ID="tabcontentExcel1" runat="server">
  <dx:ASPxButton ID="aspxbtnCloseExcel1" runat="server" Text="Close" />
  <dx:ASPxSpreadsheet ID="ASPxSpreadsheet1" runat="server" />
</dx:ContentControl></ContentCollection></dx:TabPage>
<dx:TabPage Text="Empty Word 1" ClientVisible="false"><ContentCollection><dx:ContentControl ID="tabcontentWord1" runat="server">
  <dx:ASPxButton ID="aspxbtnCloseWord" runat="server" Text="Close" />
  <dx:ASPxRichEdit ID="ASPxRichEdit1" runat="server" />
</dx:ContentControl></ContentCollection></dx:TabPage>
</TabPages>
</dx:ASPxPageControl>
</td>
</tr></table>
</dx:ASPxCallbackPanel>
</form>
</body>
</html>
