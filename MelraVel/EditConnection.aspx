<%@ Page AutoEventWireup="false" Inherits="MelraVel.EditConnection" Title="Edit Connection" %>
<html>
<head runat="server"><title>Edit Connection</title><rs:StyleLink ID="StyleLink1" runat="server" /></head>
<body>
<form id="form1" runat="server">
  <h2>Database Connection</h2>
  <dx:ASPxPanel ID="pnlConnectionType" runat="server"><dx:ASPxLabel ID="lblConnectionType" runat="server" Text="Connection type" />
    <dx:ASPxComboBox ID="cboConnectionType" runat="server">
      <Items>
        <dx:ListEditItem Text="Crystal Report" Value="CrystalReport" />
        <dx:ListEditItem Text="Pick List" Value="PickList" />
        <dx:ListEditItem Text="Connection String" Value="ConnectString" />
      </Items>
    </dx:ASPxComboBox></dx:ASPxPanel>
  <dx:ASPxPanel ID="pnlServerName" runat="server"><dx:ASPxLabel ID="lblServerName" runat="server" Text="Server name" />
    <dx:ASPxTextBox ID="ASPxTxtServerName" runat="server" /></dx:ASPxPanel>
  <dx:ASPxPanel ID="pnlDatabaseName" runat="server"><dx:ASPxLabel ID="lblDatabaseName" runat="server" Text="Database name" />
    <dx:ASPxTextBox ID="ASPxTxtDatabaseName" runat="server" /></dx:ASPxPanel>
  <dx:ASPxPanel ID="pnlDataSource" runat="server"><dx:ASPxLabel ID="lblDataSource" runat="server" Text="Data source (pick lists)" />
    <dx:ASPxComboBox ID="cboDataSource" runat="server">
      <Items>
        <dx:ListEditItem Text="SQL Server" Value="SQLServer" />
        <dx:ListEditItem Text="Access" Value="Access" />
        <dx:ListEditItem Text="Oracle" Value="Oracle" />
        <dx:ListEditItem Text="DSN" Value="DSN" />
      </Items>
    </dx:ASPxComboBox></dx:ASPxPanel>
  <dx:ASPxPanel ID="pnlUserID" runat="server"><dx:ASPxLabel ID="lblUserID" runat="server" Text="User ID" />
    <dx:ASPxTextBox ID="ASPxTxtUserID" runat="server" /></dx:ASPxPanel>
  <dx:ASPxPanel ID="pnlPassword" runat="server"><dx:ASPxLabel ID="lblPassword" runat="server" Text="Password (blank keeps the saved one)" />
    <dx:ASPxTextBox ID="ASPxTxtPassword" runat="server" Password="true" /></dx:ASPxPanel>
  <dx:ASPxPanel ID="pnlConnectionString" runat="server"><dx:ASPxLabel ID="lblConnectionString" runat="server" Text="Connection string" />
    <dx:ASPxTextBox ID="ASPxTxtConnectionString" runat="server" /></dx:ASPxPanel>
  <dx:ASPxPanel ID="pnlUseNewServer" runat="server"><dx:ASPxLabel ID="lblUseNewServer" runat="server" Text="Use new server" />
    <dx:ASPxCheckBox ID="ASPxchkUseNewServer" runat="server" /></dx:ASPxPanel>
  <dx:ASPxPanel ID="pnlNewServerName" runat="server"><dx:ASPxLabel ID="lblNewServerName" runat="server" Text="New server name" />
    <dx:ASPxTextBox ID="ASPxTxtNewServerName" runat="server" /></dx:ASPxPanel>
  <dx:ASPxPanel ID="pnlNewDatabaseName" runat="server"><dx:ASPxLabel ID="lblNewDatabaseName" runat="server" Text="New database name" />
    <dx:ASPxTextBox ID="ASPxTxtNewDatabaseName" runat="server" /></dx:ASPxPanel>
  <p><dx:ASPxButton ID="ASPxbtnOk" runat="server" Text="OK" /> <dx:ASPxButton ID="ASPxbtnCancel" runat="server" Text="Cancel" CausesValidation="false" /></p>
</form>
</body>
</html>
