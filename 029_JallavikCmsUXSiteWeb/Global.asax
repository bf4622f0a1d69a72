<%@ Application Inherits="Jallavik.Cms.UX.Site.Web.Global" Language="C#" %>
