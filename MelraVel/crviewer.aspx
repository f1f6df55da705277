<%@ Page AutoEventWireup="false" Inherits="MelraVel.CRViewer" Title="Report" %>
<html>
<head id="Head1" runat="server"><title>Report</title></head>
<body>
<form id="form1" runat="server">
  <dx:ASPxLabel ID="ASPxlblReportTitle" runat="server" /> <dx:ASPxButton ID="aspxbtnCloseReport" runat="server" Text="Close" />
  <p><dx:ASPxLabel ID="ASPxlblInstructions" runat="server" /></p>
  <asp:HiddenField ID="hideDocID" runat="server" />
  <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
</form>
</body>
</html>
