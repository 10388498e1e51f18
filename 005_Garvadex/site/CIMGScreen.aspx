<%@ Page Inherits="Garvadex.SiteWeb.CIMGScreen" %>
<%@ Register Src="GestionScreen.ascx" TagPrefix="gx" TagName="GestionScreen" %>
<!DOCTYPE html>
<html>
<head><title>Screens</title></head>
<body>
<form id="ScreenForm" runat="server">
  <p><asp:Label ID="Label1" runat="server" /> <asp:HyperLink ID="Admin" runat="server" NavigateUrl="CIMGScreen.aspx?admin=1" Text="Administration" /></p>
  <gx:GestionScreen ID="GestionScreen" runat="server" Visible="false" />
  <asp:Table ID="MyTable" runat="server" CellSpacing="4">
    <asp:TableRow><asp:TableHeaderCell ColumnSpan="4"><asp:Label ID="Label2" runat="server" Text="Screens" /></asp:TableHeaderCell></asp:TableRow>
    <asp:TableRow><asp:TableCell /><asp:TableCell /><asp:TableCell /><asp:TableCell /></asp:TableRow>
    <asp:TableRow><asp:TableCell /><asp:TableCell /><asp:TableCell /><asp:TableCell /></asp:TableRow>
    <asp:TableRow><asp:TableCell /><asp:TableCell /><asp:TableCell /><asp:TableCell /></asp:TableRow>
    <asp:TableRow><asp:TableCell /><asp:TableCell /><asp:TableCell /><asp:TableCell /></asp:TableRow>
  </asp:Table>
</form>
</body>
</html>
