<%@ Control Language="C#" Inherits="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.TreeTemplateBase" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Tree" %>
<script runat="server">
    // The ZenteTo tree's server-rendered template: the tree's items as nested lists.
    private Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection items;

    protected override PlaceHolder ControlPlaceHolder { get { return fields; } }

    public override string SerializeData(Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection data, bool ajaxCallback)
    {
        items = data;
        JSON = base.SerializeData(data, ajaxCallback);
        return JSON;
    }

    private void RenderItems(HtmlTextWriter writer, Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection nodes)
    {
        if (nodes == null || nodes.Count == 0)
        {
            return;
        }
        writer.Write("<ul>");
        foreach (ITreeNode node in nodes)
        {
            writer.Write("<li id=\"" + ClientID + "_" + HttpUtility.HtmlAttributeEncode(node.Id) + "\">");
            writer.Write(string.IsNullOrEmpty(node.NavigateUrl) ? HttpUtility.HtmlEncode(node.Text)
                : "<a href=\"" + HttpUtility.HtmlAttributeEncode(node.NavigateUrl) + "\">" + HttpUtility.HtmlEncode(node.Text) + "</a>");
            RenderItems(writer, node.Items);
            writer.Write("</li>");
        }
        writer.Write("</ul>");
    }

    protected override void Render(HtmlTextWriter writer)
    {
        writer.Write("<div id=\"" + ClientID + "\" class=\"" + HttpUtility.HtmlAttributeEncode(CssClass) + "\">");
        base.Render(writer);
        RenderItems(writer, items);
        writer.Write("</div>");
    }
</script>
<asp:PlaceHolder ID="fields" runat="server" />
