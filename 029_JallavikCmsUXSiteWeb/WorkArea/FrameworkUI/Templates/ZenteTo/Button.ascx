<%@ Control Language="C#" %>
<script runat="server">
    // The ZenteTo button's element, which the button's script selects, as its display mode asks: a
    // link, a button, a submit button, or a check box or radio button (posted under the button's
    // name) with its label. A click runs the button's client script, then its postback.
    protected Jallavik.Cms.Framework.UI.Controls.ZenteTo.Button Widget { get { return (Jallavik.Cms.Framework.UI.Controls.ZenteTo.Button)Parent; } }

    protected override void OnInit(EventArgs e)
    {
        base.OnInit(e);
        if (string.IsNullOrEmpty(Widget.Selector))
        {
            Widget.Selector = Widget.ClientID;
        }
        Widget.CheckableControlClientID = Widget.ClientID;
        Widget.CheckableControlUniqueID = Widget.UniqueID;
    }

    protected override void Render(HtmlTextWriter writer)
    {
        string id = "id=\"" + Widget.ClientID + "\"";
        string attributes = id + " class=\"zenteto-control zenteto-button\" title=\"" + HttpUtility.HtmlAttributeEncode(Widget.ToolTip) + "\" onclick=\""
            + HttpUtility.HtmlAttributeEncode((Widget.OnClientClick ?? string.Empty) + Widget.PostBackTrigger) + "\"";
        string text = HttpUtility.HtmlEncode(Widget.Text);
        string check = " name=\"" + Widget.UniqueID + "\"" + (Widget.Checked ? " checked=\"checked\"" : string.Empty);
        switch (Widget.DisplayMode)
        {
            case Jallavik.Cms.Framework.UI.Controls.ZenteTo.Button.MarkupMode.Anchor:
                writer.Write("<a href=\"" + HttpUtility.HtmlAttributeEncode(string.IsNullOrEmpty(Widget.NavigateUrl) ? "#" : Widget.NavigateUrl) + "\" " + attributes + ">" + text + "</a>");
                break;
            case Jallavik.Cms.Framework.UI.Controls.ZenteTo.Button.MarkupMode.Submit:
                writer.Write("<button type=\"submit\" " + attributes + ">" + text + "</button>");
                break;
            case Jallavik.Cms.Framework.UI.Controls.ZenteTo.Button.MarkupMode.Checkbox:
                writer.Write("<input type=\"checkbox\" " + attributes + check + " /><label for=\"" + Widget.ClientID + "\">" + text + "</label>");
                break;
            case Jallavik.Cms.Framework.UI.Controls.ZenteTo.Button.MarkupMode.RadioButton:
                writer.Write("<input type=\"radio\" value=\"true\" " + attributes + check + " /><label for=\"" + Widget.ClientID + "\">" + text + "</label>");
                break;
            default:
                writer.Write("<button type=\"button\" " + attributes + ">" + text + "</button>");
                break;
        }
    }
</script>
