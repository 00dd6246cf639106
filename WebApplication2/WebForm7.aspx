<%@ Page AutoEventWireup="false" Inherits="WebApplication2.WebForm7" %>
