<%@ WebService Class="WebService2.Service1" %>
