<%@ Control Language="C#" Inherits="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.ValidatingTemplateBase`1[[Jallavik.Cms.Framework.UI.Controls.ZenteTo.IntegerField, Jallavik.Cms.Framework.UI.Controls.ZenteTo]]" %>
<script runat="server">
    // The ZenteTo integer field's text box, which its rules validate.
    public override string Text { get { return input.Text; } set { input.Text = value; } }

    public override Control ControlToValidate { get { return input; } }

    public override string ValidationGroup { get; set; }

    public override string LabelableControlID { get { return input.ClientID; } }

    protected override void OnInitialize(object sender, EventArgs e) { }

    protected override void OnRegisterResources(object sender, EventArgs e) { }

    protected override void OnReady(object sender, EventArgs e) { }
</script>
<asp:TextBox ID="input" runat="server" CssClass="zenteto-control zenteto-integer" />
