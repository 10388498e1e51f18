<%@ Application Inherits="sphere.Global" %>
