<%@ Control Inherits="Garvadex.SiteWeb.CDataPager" %>
