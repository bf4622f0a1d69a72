<%@ Control Language="C#" %>
<%-- 016's tree views: an item of the menu (its tree node), its sub-menu in itemPlaceholder. --%>
<li><a href="<%# Eval("NavigateUrl") %>"><%# Eval("Text") %></a><asp:PlaceHolder ID="itemPlaceholder" runat="server" /></li>
