<%@ Control Language="C#" %>
<%@ Register TagPrefix="zt" Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo" Assembly="Jallavik.Cms.Framework.UI.Controls.ZenteTo" %>
<script runat="server">
    // A context menu's item (the node its container binds): its text, a link where it navigates,
    // its click script, and the place for its sub-menu.
    protected Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items.Node Item
    {
        get { return (Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items.Node)DataBinder.GetDataItem(Parent); }
    }
</script>
<li class="zenteto-contextmenu-item<%# Item.IsSelected ? " ui-state-active" : "" %>"><a href="<%# HttpUtility.HtmlAttributeEncode(string.IsNullOrEmpty(Item.NavigateUrl) ? "#" : Item.NavigateUrl) %>" title="<%# HttpUtility.HtmlAttributeEncode(Item.Tooltip) %>" onclick="<%# HttpUtility.HtmlAttributeEncode(Item.OnClientClick) %>"><%# HttpUtility.HtmlEncode(Item.Text) %></a><zt:PlaceHolderControl ID="itemPlaceholder" runat="server" /></li>
