<%@ Page AutoEventWireup="false" Inherits="MelraVel.CRViewer2" Title="Report" %>
<html>
<head id="Head1" runat="server"><title>Report</title></head>
<body>
<form id="form1" runat="server">
  <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
</form>
</body>
</html>
