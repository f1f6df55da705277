<%@ Page AutoEventWireup="false" Inherits="MelraVel.Scheduler" Title="Run Now" %>
<html><head runat="server"><title>Run Now</title></head>
<body><form id="form1" runat="server">
  <dx:ASPxLabel ID="lblScheduledJob" runat="server" Text="The job has been added to the queue." />
</form></body></html>
