<%@ Control Language="C#" %>
<%-- 016's MenuView: a level of the menu, its items in listPlaceholder. --%>
<ul><asp:PlaceHolder ID="listPlaceholder" runat="server" /></ul>
