<%@ Page AutoEventWireup="false" Inherits="MelraVel.MoveDocument" Title="Move Document" %>
<html>
<head runat="server"><title>Move Document</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <div id="errorMessage" runat="server"><asp:Label ID="lblErrorMessage" runat="server" /></div>
  <p>Document: <asp:Label ID="lblDocName" runat="server" /></p>
  <p>Move to folder:</p>
  <telerik:RadTreeView ID="RadTreeFolders" runat="server" CheckBoxes="true" />
  <p><asp:Button ID="btnSave" runat="server" Text="Move" /> <asp:Button ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" /></p>
  <div id="errorMessageBottom" runat="server"><asp:Label ID="lblErrorMessageBottom" runat="server" /></div>
</form>
</body>
</html>
