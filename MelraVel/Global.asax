<%@ Application Inherits="MelraVel.Global_asax" %>
