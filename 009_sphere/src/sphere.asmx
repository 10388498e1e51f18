<%@ WebService Class="sphere.Service1" %>
