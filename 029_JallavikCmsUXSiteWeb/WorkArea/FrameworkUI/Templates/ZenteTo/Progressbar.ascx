<%@ Control Language="C#" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets" %>
<script runat="server">
    // The ZenteTo progress bar's element, which the progress bar's script selects.
    protected override void OnInit(EventArgs e)
    {
        base.OnInit(e);
        var progressbar = (ProgressbarBase)Parent;
        if (string.IsNullOrEmpty(progressbar.Selector))
        {
            progressbar.Selector = "#" + bar.ClientID;
        }
    }
</script>
<div id="bar" runat="server" class="zenteto-control zenteto-progressbar"></div>
