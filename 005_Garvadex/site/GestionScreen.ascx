<%@ Control Inherits="Garvadex.SiteWeb.CGestionScreen" %>
<div id="GestionScreen">
  <h2>Gestion des screens</h2>
  <asp:Label ID="UserName" runat="server" />
</div>
