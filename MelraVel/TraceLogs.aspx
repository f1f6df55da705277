<%@ Page AutoEventWireup="false" Inherits="MelraVel.TraceLogs" Title="Log Files" %>
<html>
<head runat="server"><title>Log Files</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Log Files</h2>
  <p><a href="AdministrationLinks.aspx">Administration</a></p>
  <p><dx:ASPxButton ID="btnDeleteAllLogs" runat="server" Text="Delete all logs" /></p>
  <asp:ObjectDataSource ID="dataTraceLogs" runat="server" TypeName="FenreNix.TraceLog" SelectMethod="GetAllTraceLogs" DeleteMethod="DeleteFromFileSystem" />
  <dx:ASPxGridView ID="gridTraceLogs" runat="server" KeyFieldName="FileName" DataSourceID="dataTraceLogs">
    <Columns>
      <dx:GridViewDataColumn FieldName="FileName" Caption="File" />
      <dx:GridViewDataColumn FieldName="FileSize" Caption="Size" />
      <dx:GridViewDataColumn FieldName="LastWriteTime" Caption="Last Written" />
      <dx:GridViewCommandColumn Name="Commands" ShowDeleteButton="true" />
    </Columns>
  </dx:ASPxGridView>
  <p>Download:</p>
  <asp:Repeater ID="repDownloads" runat="server" DataSourceID="dataTraceLogs">
    <ItemTemplate><a href="<%# Eval("DownloadHref") %>"><%# Eval("FileName") %></a><br /></ItemTemplate>
  </asp:Repeater>
</form>
</body>
</html>
