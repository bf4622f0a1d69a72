<%@ Control Language="C#" %>
<%-- 016's tree views: a level of the menu, its items in listPlaceholder. --%>
<ul><asp:PlaceHolder ID="listPlaceholder" runat="server" /></ul>
