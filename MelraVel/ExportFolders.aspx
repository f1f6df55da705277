<%@ Page AutoEventWireup="false" Inherits="MelraVel.ExportFolders" Title="Saved File Locations" %>
<html>
<head runat="server"><title>Saved File Locations</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Saved File Locations</h2>
  <p><a href="AdministrationLinks.aspx">Administration</a></p>
  <asp:ObjectDataSource ID="dataExportFolders" runat="server" TypeName="FenreNix.ExportFolder"
      SelectMethod="GetExportFolders" InsertMethod="InsertExportFolder" UpdateMethod="UpdateExportFolder" DeleteMethod="DeleteExportFolderByID" />
  <dx:ASPxGridView ID="grdExportFolders" runat="server" KeyFieldName="ID" DataSourceID="dataExportFolders">
    <Columns>
      <dx:GridViewDataColumn FieldName="FolderPath" Caption="Folder" />
      <dx:GridViewDataColumn FieldName="AddedBy" Caption="Added By" ReadOnly="true" />
      <dx:GridViewDataColumn FieldName="ModifiedBy" Caption="Modified By" ReadOnly="true" />
      <dx:GridViewDataColumn FieldName="ModifiedDate" Caption="Modified" ReadOnly="true" />
      <dx:GridViewCommandColumn Name="Commands" ShowNewButtonInHeader="true" ShowEditButton="true" ShowDeleteButton="true" />
    </Columns>
  </dx:ASPxGridView>
</form>
</body>
</html>
