<%@ Control Language="C#" %>
<%@ Implements Interface="System.Web.UI.IBindableTemplate" %>
<%-- 016's SiteSearchResultsView: the results of the search model. --%>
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
    <ItemTemplate><div class="result"><a href="<%# Eval("Url") %>"><%# Eval("Title") %></a><p><%# Eval("Summary") %></p></div></ItemTemplate>
</asp:Repeater>
