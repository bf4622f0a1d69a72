<%@ Control Language="C#" %>
<%@ Implements Interface="System.Web.UI.IBindableTemplate" %>
<%-- 016's FacetsView: the refiners (facets) of the search model. --%>
<script runat="server">
    public System.Collections.Specialized.IOrderedDictionary ExtractValues(Control container)
    {
        return new System.Collections.Specialized.OrderedDictionary();
    }

    public void InstantiateIn(Control container)
    {
        container.Controls.Add(this);
    }
</script>
<asp:Repeater ID="facets" runat="server" DataSource='<%# Eval("Refiners") %>'>
    <ItemTemplate><div class="facet"><%# Eval("Name") %></div></ItemTemplate>
</asp:Repeater>
