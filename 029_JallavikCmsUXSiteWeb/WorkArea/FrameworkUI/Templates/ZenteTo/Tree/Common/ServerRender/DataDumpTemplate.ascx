<%@ Control Language="C#" Inherits="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.TreeTemplateBase" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Tree" %>
<script runat="server">
    // The trees' default template: the tree's data as it is serialized.
    protected override PlaceHolder ControlPlaceHolder { get { return fields; } }

    public override string SerializeData(Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection data, bool ajaxCallback)
    {
        JSON = base.SerializeData(data, ajaxCallback);
        return JSON;
    }
</script>
<div id="<%= ClientID %>" class="<%= CssClass %>"><asp:PlaceHolder ID="fields" runat="server" /><pre><%= HttpUtility.HtmlEncode(JSON) %></pre></div>
