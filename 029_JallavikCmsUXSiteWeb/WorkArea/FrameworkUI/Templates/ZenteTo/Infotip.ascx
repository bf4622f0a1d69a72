<%@ Control Language="C#" %>
<script runat="server">
    // The ZenteTo infotip's help icon (which its script selects, inside the infotip's element),
    // carrying the tip's text.
    protected Jallavik.Cms.Framework.UI.Controls.ZenteTo.Infotip Widget { get { return (Jallavik.Cms.Framework.UI.Controls.ZenteTo.Infotip)Parent; } }
</script>
<span id="<%= Widget.ClientID %>" class="zenteto-control <%= Widget.ControlClass %>"><span class="<%= Widget.IconClass %> ui-icon-help" title="<%= HttpUtility.HtmlAttributeEncode(Widget.Text) %>"></span></span>
