<%@ Control Language="C#" Inherits="Jallavik.Cms.PageBuilder.WidgetHost" %>
<%-- The frame of one widget of a page-builder page. Whoever places the host (a drop zone, the multivariate
     experiment) sets its column, column guid and order and then calls WidgetHost_Load, which loads the
     widget the page's data puts there, with its settings, into the frame. --%>
<script runat="server">
    public void WidgetHost_Load()
    {
        LoadWidget();
        phWidget.Controls.Clear();
        if (InternalWidget != null)
        {
            phWidget.Controls.Add(InternalWidget);
        }
    }
</script>
<div class="widget"><asp:PlaceHolder ID="phWidget" runat="server" /></div>
