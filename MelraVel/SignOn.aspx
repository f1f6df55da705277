<%@ Page AutoEventWireup="false" Inherits="MelraVel.SignOn" Title="Sign On" %>
<html>
<head id="Head1" runat="server"><title>Sign On</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <div id="ctlLogOff" runat="server"></div>
  <asp:Repeater ID="ctlLinks" runat="server">
    <ItemTemplate><a href="<%# Eval("HyperLink") %>"><%# Eval("LinkDescription") %></a> </ItemTemplate>
  </asp:Repeater>
  <table>
    <tr><td>Login</td><td><asp:TextBox ID="txtUserID" runat="server" /></td></tr>
    <tr><td>Password</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></td></tr>
    <tr><td></td><td><asp:Button ID="btnLogin" runat="server" Text="Sign On" /></td></tr>
    <tr id="ErrorMessageRow" runat="server"><td id="ctlErrorMsg" runat="server" colspan="2"></td></tr>
    <tr id="TrialMessageRow" runat="server"><td id="TrialMsgCell" runat="server" colspan="2"></td></tr>
    <tr><td id="ctlErrorMsg2" runat="server" colspan="2"></td></tr>
  </table>
  <p><asp:Label ID="lblFooter1" runat="server" /> <asp:Label ID="lblFooter2" runat="server" /> <asp:Label ID="lblFooter3" runat="server" /></p>
</form>
</body>
</html>
