<%@ Page AutoEventWireup="false" Inherits="MelraVel.ReportViewer" Title="Report" %>
<html>
<head id="Head1" runat="server"><title>Report</title></head>
<body>
<form id="form1" runat="server">
  <dx:ASPxWebDocumentViewer ID="webreportViewer" runat="server" />
</form>
</body>
</html>
