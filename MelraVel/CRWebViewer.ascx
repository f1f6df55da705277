<%@ Control AutoEventWireup="false" Inherits="MelraVel.CRWebViewer" %>
<asp:Button ID="btnCloseReport1" runat="server" Text="Close" />
<CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
