<%@ Control Language="C#" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets" %>
<script runat="server">
    // The ZenteTo message: its icon and its content, in the classes of its display mode.
    protected MessageBase Message { get { return (MessageBase)Parent; } }

    protected override void OnPreRender(EventArgs e)
    {
        base.OnPreRender(e);
        if (content.Controls.Count == 0 && Message.ContentTemplate != null)
        {
            Message.ContentTemplate.InstantiateIn(content);
        }
    }
</script>
<div class="zenteto-control zenteto-message ui-corner-all <%= Message.ControlClass %>"><span class="ui-icon <%= Message.IconClass %>"></span><asp:PlaceHolder ID="content" runat="server" /></div>
