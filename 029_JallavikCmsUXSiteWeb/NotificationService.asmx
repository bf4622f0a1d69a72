<%@ WebService Language="C#" Class="Jallavik.Cms.WebServices.NotificationService, Jallavik.Cms.Framework" %>
