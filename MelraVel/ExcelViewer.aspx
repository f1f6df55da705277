<%@ Page AutoEventWireup="false" Inherits="MelraVel.ExcelViewer" Title="Spreadsheet" %>
<html>
<head id="Head1" runat="server"><title>Spreadsheet</title></head>
<body>
<form id="form1" runat="server">
  <dx:ASPxSpreadsheet ID="ASPxSpreadsheet1" runat="server" />
</form>
</body>
</html>
