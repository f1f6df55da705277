<%@ Page AutoEventWireup="false" Inherits="MelraVel.ApplicationError2" %>
<html><head><title>Application Error</title></head>
<body><form id="form1" runat="server">
  <p><asp:TextBox ID="txtError" runat="server" TextMode="MultiLine" Rows="8" Columns="80" ReadOnly="true" /></p>
  <p>E-mail <asp:TextBox ID="txtEmail" runat="server" /> Company <asp:TextBox ID="txtCompany" runat="server" /></p>
  <p>Comment <asp:TextBox ID="txtComment" runat="server" TextMode="MultiLine" Rows="4" Columns="80" /></p>
  <p><asp:Button ID="btnSubmit" runat="server" Text="Submit" /> <asp:Button ID="btnClose" runat="server" Text="Close" /></p>
</form></body></html>
