<%@ Control AutoEventWireup="false" Inherits="MelraVel.CRViewerControl" %>
<asp:Button ID="btnCloseReport" runat="server" Text="Close" />
<CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
