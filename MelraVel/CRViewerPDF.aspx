<%@ Page AutoEventWireup="false" Inherits="MelraVel.CRViewerPDF" Title="Report" %>
<%@ Register TagPrefix="uc" TagName="ReportParameters" Src="~/ReportParameters.ascx" %>
<html>
<head id="Head1" runat="server"><title>Report</title></head>
<body>
<form id="form1" runat="server">
  <div id="ctlLogOff" runat="server"></div>
  <asp:Label ID="lblCompanyName" runat="server" />
  <asp:Repeater ID="ctlLinks" runat="server">
    <ItemTemplate><a href="<%# Eval("HyperLink") %>"><%# Eval("LinkDescription") %></a> </ItemTemplate>
  </asp:Repeater>
  <asp:Panel ID="pdfPanel" runat="server"></asp:Panel>
  <asp:Panel ID="pnlParameters" runat="server" Visible="false">
    <h2 id="ctlReportTitle" runat="server"></h2>
    <table><tr id="MissingParameterMessageRow" runat="server" visible="false"><td id="MissingParameterMessageCell" runat="server"></td></tr></table>
    <uc:ReportParameters ID="ReportParameters1" runat="server" />
    <asp:Button ID="btnRunReport" runat="server" Text="Run Report" />
  </asp:Panel>
  <asp:TextBox ID="txtMode" runat="server" Text="Report" Style="display:none" />
  <asp:Panel ID="ViewerPanel" runat="server">
    <asp:HiddenField ID="hideDocID" runat="server" />
    <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
  </asp:Panel>
  <p><asp:Label ID="lblFooter1" runat="server" /> <asp:Label ID="lblFooter2" runat="server" /></p>
</form>
</body>
</html>
