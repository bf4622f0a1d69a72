<%@ Control Language="C#" Inherits="System.Web.UI.UserControl" %>
<%@ Implements Interface="System.Web.UI.IBindableTemplate" %>
<%@ Implements Interface="System.Web.UI.IPostBackEventHandler" %>
<%@ Import Namespace="System.Collections.Specialized" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets" %>
<script runat="server">
    // The ZenteTo pager: links to the pages around the current one (the pager's leading and
    // trailing counts); a link posts back to this template, which hands the page to the pager.
    public void InstantiateIn(Control container) { container.Controls.Add(this); }

    public IOrderedDictionary ExtractValues(Control container) { return new OrderedDictionary(); }

    private PagerBase Pager { get { return (PagerBase)Parent.Parent; } }

    private PageInfo PageInfo { get { return DataBinder.GetDataItem(Parent) as PageInfo; } }

    public void RaisePostBackEvent(string eventArgument)
    {
        Pager.SetPageInfo(PageInfo ?? new PageInfo());
        Pager.SetPage(int.Parse(eventArgument));
    }

    protected override void Render(HtmlTextWriter writer)
    {
        PageInfo info = PageInfo;
        if (info == null || info.PageCount < 2)
        {
            return;
        }
        int first = Math.Max(0, info.CurrentPageIndex - Pager.LeadingPageCount);
        int last = Math.Min(info.PageCount - 1, info.CurrentPageIndex + Pager.TrailingPageCount);
        writer.Write("<div class=\"zenteto-control zenteto-pager\">");
        for (int page = first; page <= last; page++)
        {
            writer.Write(page == info.CurrentPageIndex
                ? "<span class=\"ui-state-active\">" + (page + 1) + "</span>"
                : "<a href=\"" + Page.ClientScript.GetPostBackClientHyperlink(this, page.ToString(), true) + "\">" + (page + 1) + "</a>");
        }
        writer.Write("</div>");
    }
</script>
