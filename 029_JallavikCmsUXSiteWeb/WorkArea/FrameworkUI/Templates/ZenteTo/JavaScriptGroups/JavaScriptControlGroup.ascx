<%@ Control Language="C#" Inherits="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.TemplateBase`1[[Jallavik.Cms.Framework.UI.Controls.ZenteTo.JavaScriptControlGroup, Jallavik.Cms.Framework.UI.Controls.ZenteTo]]" %>
<script runat="server">
    // The ZenteTo script group's place for its modules (their scripts).
    protected override void OnInitialize(object sender, EventArgs e)
    {
        ControlContainer.ModulePlaceHolder = modules;
    }

    protected override void OnRegisterResources(object sender, EventArgs e) { }

    protected override void OnReady(object sender, EventArgs e) { }
</script>
<asp:PlaceHolder ID="modules" runat="server" />
