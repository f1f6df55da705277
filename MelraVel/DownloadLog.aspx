<%@ Page AutoEventWireup="false" Inherits="MelraVel.DownloadLog" Title="Download Log" %>
<html>
<head runat="server"><title>Download Log</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
