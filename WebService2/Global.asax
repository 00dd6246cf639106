<%@ Application Inherits="WebService2.Global" %>
