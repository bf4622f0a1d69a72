<%@ Application Inherits="Jallavik.Dashboard.Global" Language="C#" %>
