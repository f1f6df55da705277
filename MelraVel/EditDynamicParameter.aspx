<%@ Page AutoEventWireup="false" Inherits="MelraVel.EditDynamicParameter" Title="Dynamic Parameter" %>
<html>
<head runat="server"><title>Dynamic Parameter</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <asp:HiddenField ID="hiddenReportID" runat="server" />
  <table>
    <tr><td>Folder</td><td id="ctlFolder" runat="server"></td></tr>
    <tr><td>Report</td><td id="ctlReport" runat="server"></td></tr>
    <tr><td>Parameter</td><td><asp:DropDownList ID="ddlParameterList" runat="server" /></td></tr>
    <tr><td>Connection</td><td><asp:DropDownList ID="ddlServerName" runat="server" DataTextField="DynamicParameterListName" DataValueField="ID" /></td></tr>
    <tr><td>Pick-list SQL<br />(columns ValueColumn, DescriptionColumn)</td><td><asp:TextBox ID="txtSQL" runat="server" TextMode="MultiLine" Rows="5" Columns="60" />
      <asp:RequiredFieldValidator ID="ctlValidateSQL" runat="server" ControlToValidate="txtSQL" Display="Dynamic" ErrorMessage="* SQL is required." /></td></tr>
    <tr><td>Test values</td><td>@UserID <asp:TextBox ID="txtTestUserID" runat="server" /> @UserID2 <asp:TextBox ID="txtTestUserID2" runat="server" />
      @UserID3 <asp:TextBox ID="txtTestUserID3" runat="server" /> @UserID4 <asp:TextBox ID="txtTestUserID4" runat="server" /> @UserID5 <asp:TextBox ID="txtTestUserID5" runat="server" /></td></tr>
    <tr><td><asp:LinkButton ID="btnTestPickList" runat="server" Text="Test the pick list" CausesValidation="false" /></td>
        <td><asp:DropDownList ID="ddlTestPickList" runat="server" DataTextField="DescriptionColumn" DataValueField="ValueColumn" /> <span id="ctlTestError" runat="server"></span></td></tr>
  </table>
  <p><asp:Button ID="btnOK" runat="server" Text="OK" /> <asp:Button ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" /></p>
</form>
</body>
</html>
