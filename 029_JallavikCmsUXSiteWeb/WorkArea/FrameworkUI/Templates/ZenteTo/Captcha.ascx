<%@ Control Language="C#" Inherits="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.ValidatingTemplateBase`1[[Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.CaptchaBase, Jallavik.Cms.Framework.UI.Controls.ZenteTo]]" %>
<%@ Import Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets" %>
<script runat="server">
    // The ZenteTo captcha: the image of a code that the captcha handler draws in the widget's
    // length, kind, font and colours, keeping it in the session under the widget's id, and the box
    // for the answer, which the widget's rule checks against that code on the server.
    protected CaptchaBase Widget { get { return (CaptchaBase)Parent; } }

    public override string Text { get { return input.Text; } set { input.Text = value; } }

    public override Control ControlToValidate { get { return input; } }

    public override string ValidationGroup { get; set; }

    public override string LabelableControlID { get { return input.ClientID; } }

    protected string ImageUrl
    {
        get
        {
            return Widget.HandlerPath + "?key=" + HttpUtility.UrlEncode(Widget.ClientID) + "&length=" + Widget.CodeLength + "&type=" + Widget.CodeType
                + "&font=" + HttpUtility.UrlEncode(Widget.FontFamily) + "&fore=" + HttpUtility.UrlEncode(System.Drawing.ColorTranslator.ToHtml(Widget.ForegroundColor))
                + "&back=" + HttpUtility.UrlEncode(System.Drawing.ColorTranslator.ToHtml(Widget.BackgroundColor)) + "&r=" + Guid.NewGuid().ToString("N");
        }
    }

    protected override void OnInitialize(object sender, EventArgs e)
    {
        if (string.IsNullOrEmpty(Widget.Selector))
        {
            Widget.Selector = Widget.ClientID;
        }
        foreach (var rule in Widget.ValidationRules)
        {
            var check = rule as Jallavik.Cms.Framework.UI.Controls.ZenteTo.CustomRule;
            if (check != null)
            {
                check.Validating += (source, args) => args.IsValid = input.Text.Length > 0 && input.Text == Session["ZenteToCaptcha_" + Widget.ClientID] as string;
                check.ServerValidationEnabled = true;
            }
        }
    }

    protected override void OnRegisterResources(object sender, EventArgs e) { }

    protected override void OnReady(object sender, EventArgs e) { }
</script>
<div id="<%= Widget.ClientID %>" class="zenteto-control zenteto-captcha"><img src="<%= ImageUrl %>" alt="<%= HttpUtility.HtmlAttributeEncode(Widget.AlternateText) %>" title="<%= HttpUtility.HtmlAttributeEncode(Widget.Title) %>" />
<asp:TextBox ID="input" runat="server" AutoCompleteType="Disabled" /></div>
