<%@ Page AutoEventWireup="false" Inherits="MelraVel.ScheduleError" Title="Scheduled Job Error" %>
<html><head runat="server"><title>Scheduled Job Error</title></head>
<body><form id="form1" runat="server">
  <h2>Scheduled Job Error</h2>
  <pre><asp:Literal ID="litErrorMessage" runat="server" /></pre>
</form></body></html>
