<%@ Page Language="C#" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Tree" %>
<%-- An example of 016's views (content, menu, form, site search) with their model sources, and 017's ZenteTo grid and tree. --%>
<script runat="server">
    protected void Page_Load(object sender, EventArgs e)
    {
        grid.DataSource = new[] { new { Name = "One" }, new { Name = "Two" } };
        grid.DataBind();
        var child = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.TreeNode { Id = "2", Text = "Child" };
        tree.DataSource = new Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection { new Jallavik.Cms.Framework.UI.Controls.ZenteTo.TreeNode { Id = "1", Text = "Parent", Items = new Jallavik.Cms.Framework.UI.Tree.TreeNodeCollection { child } } };
        tree.DataBind();
    }
</script>
<html>
<body>
<form id="form1" runat="server">
    <ui:ContentModelSource ID="contentSource" runat="server" />
    <ui:ContentView ID="content" runat="server" ModelSourceID="contentSource" />
    <ui:MenuModelSource ID="menuSource" runat="server" />
    <ui:MenuView ID="menu" runat="server" ModelSourceID="menuSource" />
    <ui:FormControl ID="formView" runat="server" />
    <ui:SiteSearchInputView ID="searchInput" runat="server" />
    <ui:SiteSearchResultsView ID="searchResults" runat="server" />
    <zt:GridView ID="grid" runat="server" AutoGenerateColumns="false" AllowPaging="false">
        <Columns><asp:BoundField DataField="Name" HeaderText="Name" /></Columns>
    </zt:GridView>
    <zt:Tree ID="tree" runat="server" DefaultTemplate="ServerRender" />
</form>
</body>
</html>
