<%@ Control Language="C#" %>
<%@ Implements Interface="System.Web.UI.ITemplate" %>
<script runat="server">
    // An accordion's panel (the tab's template): its header and its content, with aspContents
    // for the controls added to the tab.
    public void InstantiateIn(Control container) { container.Controls.Add(this); }

    protected Jallavik.Cms.Framework.UI.Controls.ZenteTo.Tab Tab { get { return (Jallavik.Cms.Framework.UI.Controls.ZenteTo.Tab)Parent; } }
</script>
<h3 id="<%= Tab.ClientID %>"><a href="#"><%= HttpUtility.HtmlEncode(Tab.Text) %></a></h3>
<div class="zenteto-control zenteto-tab"><%= Tab.Content %><asp:PlaceHolder ID="aspContents" runat="server" /></div>
