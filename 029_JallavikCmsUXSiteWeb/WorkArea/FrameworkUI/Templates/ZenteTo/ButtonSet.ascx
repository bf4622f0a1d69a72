<%@ Control Language="C#" %>
<%@ Import Namespace="System.Linq" %>
<script runat="server">
    // The ZenteTo button set's element (the set's client id, which its script selects) around its
    // buttons; they move into it as the set starts, so each request they stand in the same place.
    protected override void OnInit(EventArgs e)
    {
        base.OnInit(e);
        foreach (Control button in Parent.Controls.OfType<Jallavik.Cms.Framework.UI.Controls.ZenteTo.Button>().ToList())
        {
            buttons.Controls.Add(button);
        }
    }
</script>
<div id="<%= Parent.ClientID %>" class="zenteto-control zenteto-buttonset"><asp:PlaceHolder ID="buttons" runat="server" /></div>
