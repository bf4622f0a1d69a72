<%@ Control Language="C#" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets" %>
<script runat="server">
    // The ZenteTo dialog's element, which the dialog's script selects, holding its content template.
    protected override void OnInit(EventArgs e)
    {
        base.OnInit(e);
        var dialog = (DialogBase)Parent;
        if (string.IsNullOrEmpty(dialog.Selector))
        {
            dialog.Selector = "#" + element.ClientID;
        }
        dialog.ContentTemplate.InstantiateIn(content);
    }
</script>
<div id="element" runat="server" class="zenteto-control zenteto-dialog"><asp:PlaceHolder ID="content" runat="server" /></div>
