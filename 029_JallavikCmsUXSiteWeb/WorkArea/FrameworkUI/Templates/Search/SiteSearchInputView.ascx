<%@ Control Language="C#" %>
<%@ Implements Interface="System.Web.UI.IBindableTemplate" %>
<%-- 016's SiteSearchInputView: the query box; its button searches through the view's controller. --%>
<script runat="server">
    public System.Collections.Specialized.IOrderedDictionary ExtractValues(Control container)
    {
        return new System.Collections.Specialized.OrderedDictionary();
    }

    public void InstantiateIn(Control container)
    {
        container.Controls.Add(this);
    }

    protected void Search(object sender, EventArgs e)
    {
        ((Jallavik.Cms.Framework.UI.Controls.SiteSearchInputView)NamingContainer.NamingContainer).Controller.Search(query.Text);
    }
</script>
<asp:TextBox ID="query" runat="server" /><asp:Button ID="search" runat="server" Text="Search" OnClick="Search" />
