<%@ Application Inherits="garroTo.Global_asax" Language="VB" %>
