<%@ Control Language="C#" Inherits="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.TreeTemplateBase" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Tree" %>
<script runat="server">
    // The ZenteTo tree's client-rendered template: the tree's data goes to the page as JSON, with
    // the script that starts the client tree plug-in on this element.
    protected override PlaceHolder ControlPlaceHolder { get { return fields; } }

    public override string SerializeData(Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection data, bool ajaxCallback)
    {
        JSON = base.SerializeData(data, ajaxCallback);
        if (!ajaxCallback)
        {
            Page.ClientScript.RegisterStartupScript(GetType(), ClientID, GetInitializationScript(JSON), true);
        }
        return JSON;
    }
</script>
<div id="<%= ClientID %>" class="<%= CssClass %>"><asp:PlaceHolder ID="fields" runat="server" /></div>
