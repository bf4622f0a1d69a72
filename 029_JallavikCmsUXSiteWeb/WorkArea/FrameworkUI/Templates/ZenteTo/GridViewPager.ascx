<%@ Control Language="C#" %>
<%-- The ZenteTo GridView's pager (017's GridView loads it as its PagerTemplate): the grid's own page commands. --%>
<asp:LinkButton runat="server" CommandName="Page" CommandArgument="First" Text="&laquo;" />
<asp:LinkButton runat="server" CommandName="Page" CommandArgument="Prev" Text="&lsaquo;" />
<asp:LinkButton runat="server" CommandName="Page" CommandArgument="Next" Text="&rsaquo;" />
<asp:LinkButton runat="server" CommandName="Page" CommandArgument="Last" Text="&raquo;" />
