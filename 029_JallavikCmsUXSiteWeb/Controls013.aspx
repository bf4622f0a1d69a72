<%@ Page Language="C#" Inherits="Jallavik.Cms.PageBuilder.PageBuilder" %>
<%-- An example of 013's server controls (content block, menu, search box, login) and 032's page-builder drop zone.
     Each control reads the CMS's data from SQL Server; without it, a control shows its own error text. --%>
<script runat="server">
    public override void Error(string message) { errors.Text += Server.HtmlEncode(message) + "<br />"; }
    public override void Notify(string message) { errors.Text += Server.HtmlEncode(message) + "<br />"; }
</script>
<html>
<body>
<form id="form1" runat="server">
    <CMS:ContentBlock ID="content" runat="server" DefaultContentID="30" />
    <CMS:Menu ID="menu" runat="server" DefaultMenuID="1" />
    <CMS:Search ID="search" runat="server" />
    <CMS:Login ID="login" runat="server" />
    <pb:DropZone ID="dropZone" runat="server" />
    <asp:Literal ID="errors" runat="server" />
</form>
</body>
</html>
