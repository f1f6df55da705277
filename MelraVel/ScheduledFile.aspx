<%@ Page AutoEventWireup="false" Inherits="MelraVel.ScheduledFile" Title="Scheduled File" %>
<html>
<head id="Head1" runat="server"><title>Scheduled File</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <div id="ctlLogOff" runat="server"></div>
  <asp:Label ID="lblCompanyName" runat="server" />
  <asp:Repeater ID="ctlLinks" runat="server">
    <ItemTemplate><a href="<%# Eval("HyperLink") %>"><%# Eval("LinkDescription") %></a> </ItemTemplate>
  </asp:Repeater>
  <asp:Panel ID="ErrorPanel" runat="server" Visible="false">
    <p>The scheduled file could not be found:</p>
    <table><tr><td id="DocumentNameCell" runat="server"></td></tr></table>
  </asp:Panel>
  <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
  <p><asp:Label ID="lblFooter1" runat="server" /> <asp:Label ID="lblFooter2" runat="server" /></p>
</form>
</body>
</html>
