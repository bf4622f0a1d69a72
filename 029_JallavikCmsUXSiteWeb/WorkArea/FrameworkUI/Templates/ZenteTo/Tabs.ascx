<%@ Control Language="C#" %>
<%@ Import Namespace="System.Linq" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets" %>
<script runat="server">
    // The ZenteTo tabs' headers: a link to each visible tab's element, as the tabs script reads them.
    protected override void Render(HtmlTextWriter writer)
    {
        writer.Write("<ul>");
        foreach (Tab tab in ((TabsBase)Parent).Tabs.Controls.OfType<Tab>().Where(tab => tab.Visible))
        {
            writer.Write("<li><a href=\"#" + tab.ClientID + "\">" + HttpUtility.HtmlEncode(tab.Text) + "</a></li>");
        }
        writer.Write("</ul>");
    }
</script>
