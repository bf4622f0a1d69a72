<%@ Control Language="C#" %>
<%@ Implements Interface="System.Web.UI.IBindableTemplate" %>
<%-- 016's ProductSearchResultsView: the products the search found. --%>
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
<asp:Repeater ID="results" runat="server" DataSource='<%# Eval("Results") %>'>
    <ItemTemplate><div class="result"><%# Eval("Title") %> (<%# Eval("SKU") %>) <%# Eval("SalePrice") %><p><%# Eval("Summary") %></p></div></ItemTemplate>
</asp:Repeater>
