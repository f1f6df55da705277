<%@ Page AutoEventWireup="false" Inherits="MelraVel._Default" %>
<html><head><title>Home</title></head><body><form id="form1" runat="server"></form></body></html>
