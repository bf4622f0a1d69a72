<%@ Control Language="C#" %>
<%@ Implements Interface="System.Web.UI.IBindableTemplate" %>
<%-- 016's ContentView: the content items of the view's model, title and html. --%>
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
<asp:Repeater ID="items" runat="server" DataSource='<%# Eval("ContentList") %>'>
    <ItemTemplate><div class="content"><h2><%# Eval("Title") %></h2><%# Eval("Html") %></div></ItemTemplate>
</asp:Repeater>
