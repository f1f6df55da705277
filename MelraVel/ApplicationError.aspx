<%@ Page AutoEventWireup="false" Inherits="MelraVel.ApplicationError" %>
<html><head><title>Application Error</title></head>
<body><form id="form1" runat="server">
  <h2 id="ctlHeading" runat="server"></h2>
  <p id="ctlErrorMessage" runat="server"></p>
  <p>Page: <span id="ctlPage" runat="server"></span></p>
  <p>Cause: <span id="ctlCause" runat="server"></span></p>
  <p>Resolution: <span id="ctlResolution" runat="server"></span></p>
</form></body></html>
