<%@ Control Language="C#" Inherits="Jallavik.Cms.Framework.UI.Controls.ZenteTo.ToggleModule" %>
<%-- A script group's module: its triggers' events toggle its targets. --%>
<script type="text/javascript">$jallavik(function () { $jallavik("<%= HttpUtility.JavaScriptStringEncode(MetaData.AllTriggers) %>").on("<%= HttpUtility.JavaScriptStringEncode(MetaData.AllEvents) %>", function () { $jallavik("<%= HttpUtility.JavaScriptStringEncode(MetaData.AllTargets) %>").toggle(); }); });</script>
