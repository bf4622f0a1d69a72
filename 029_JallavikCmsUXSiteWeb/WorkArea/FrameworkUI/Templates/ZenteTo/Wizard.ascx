<%@ Control Language="C#" %>
<script runat="server">
    // The ZenteTo wizard's step listing (each step's name and status) and its buttons, each shown
    // as the wizard's state allows; they move the wizard on, back, to its finish or out.
    protected Jallavik.Cms.Framework.UI.Controls.ZenteTo.Wizard Widget { get { return (Jallavik.Cms.Framework.UI.Controls.ZenteTo.Wizard)Parent; } }

    protected void OnStart(object sender, EventArgs e) { Widget.Next(); }

    protected void OnNext(object sender, EventArgs e) { Widget.Next(); }

    protected void OnPrevious(object sender, EventArgs e) { Widget.Previous(); }

    protected void OnFinish(object sender, EventArgs e) { Widget.Complete(); }

    protected void OnCancel(object sender, EventArgs e) { Widget.Exit(); }

    protected override void OnPreRender(EventArgs e)
    {
        base.OnPreRender(e);
        listing.Visible = !Widget.HideStepListing;
        start.Visible = Widget.ShowStart;
        previous.Visible = Widget.ShowPrevious;
        next.Visible = Widget.ShowNext;
        finish.Visible = Widget.ShowFinish;
        cancel.Visible = Widget.ShowCancel;
        close.Visible = Widget.ShowClose;
        cancel.OnClientClick = Widget.OnCancelClientClick;
        close.OnClientClick = Widget.OnCloseClientClick;
    }

    protected void RenderListing(HtmlTextWriter writer, Control container)
    {
        foreach (var step in Widget.StepListing)
        {
            writer.Write("<li class=\"" + (step.IsCurrent ? "ui-state-active" : "ui-state-default") + "\">" + HttpUtility.HtmlEncode(step.Name)
                + (step.ShowStatus ? HttpUtility.HtmlEncode(Widget.Separator + " " + step.Status) : string.Empty) + "</li>");
        }
    }

    protected override void OnInit(EventArgs e)
    {
        base.OnInit(e);
        listing.SetRenderMethodDelegate(RenderListing);
    }
</script>
<ol id="listing" runat="server" class="zenteto-wizard-steps"></ol>
<div class="zenteto-control <%= Widget.ControlClass %>-buttons">
<asp:Button ID="start" runat="server" Text="Start" OnClick="OnStart" />
<asp:Button ID="previous" runat="server" Text="Previous" OnClick="OnPrevious" CausesValidation="false" />
<asp:Button ID="next" runat="server" Text="Next" OnClick="OnNext" />
<asp:Button ID="finish" runat="server" Text="Finish" OnClick="OnFinish" />
<asp:Button ID="cancel" runat="server" Text="Cancel" OnClick="OnCancel" CausesValidation="false" />
<asp:Button ID="close" runat="server" Text="Close" OnClick="OnCancel" CausesValidation="false" />
</div>
