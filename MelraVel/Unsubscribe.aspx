<%@ Page AutoEventWireup="false" Inherits="MelraVel.Unsubscribe" Title="Unsubscribe" %>
<html><head runat="server"><title>Unsubscribe</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body><form id="form1" runat="server">
  <p>Your address has been removed from this scheduled report.</p>
</form></body></html>
