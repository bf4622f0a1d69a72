<%@ Control Language="C#" %>
<%-- A context menu's list: its items go into listPlaceholder. --%>
<ul class="zenteto-control zenteto-contextmenu"><asp:PlaceHolder ID="listPlaceholder" runat="server" /></ul>
