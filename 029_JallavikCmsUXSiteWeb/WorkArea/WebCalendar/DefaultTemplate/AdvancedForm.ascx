<%@ Control Language="C#" Inherits="Jallavik.Cms.Controls.WebCalendarForms.AdvancedFormBase" %>
<%-- The web calendar's form for adding or editing an event, in its plainest form: title, place, start and
     length, folder; the event does not recur. --%>
<script runat="server">
    private readonly Telerik.Web.UI.RecurrencePattern _pattern = new Telerik.Web.UI.RecurrencePattern();
    private readonly Telerik.Web.UI.RecurrenceRange _range = new Telerik.Web.UI.RecurrenceRange();
    public override string Title { get { return txtTitle.Text; } set { txtTitle.Text = value; } }
    public override string Location { get { return txtLocation.Text; } set { txtLocation.Text = value; } }
    public override string Subject { get { return txtTitle.Text; } set { txtTitle.Text = value; } }
    public override long Folder { get { long f; long.TryParse(hdnFolder.Value, out f); return f; } set { hdnFolder.Value = value.ToString(); } }
    public override bool AllDay { get { return chkAllDay.Checked; } set { chkAllDay.Checked = value; } }
    public override string TaxonomyIDs { get; set; }
    public override DateTime OriginalStartDateTime { get; set; }
    public override DateTime Start { get { DateTime d; return DateTime.TryParse(txtStart.Text, out d) ? d : DateTime.Now; } set { txtStart.Text = value.ToString("g"); } }
    public override Telerik.Web.UI.RecurrencePattern Pattern { get { return _pattern; } }
    public override Telerik.Web.UI.RecurrenceRange Range
    {
        get { int m; _range.Start = Start; _range.EventDuration = TimeSpan.FromMinutes(int.TryParse(txtMinutes.Text, out m) ? m : 60); return _range; }
    }
    public override string Metadata { get { return string.Empty; } }
    public override string ManualAliasName { get; set; }
    public override string ManualAliasExtension { get; set; }
    public override bool IsEventSearchable { get; set; }
    public override string Image { get { return string.Empty; } }
</script>
<div class="rsAdvancedEdit">
  <label>Title <asp:TextBox ID="txtTitle" runat="server" /></label>
  <label>Location <asp:TextBox ID="txtLocation" runat="server" /></label>
  <label>Start <asp:TextBox ID="txtStart" runat="server" /></label>
  <label>Minutes <asp:TextBox ID="txtMinutes" runat="server" Text="60" /></label>
  <label><asp:CheckBox ID="chkAllDay" runat="server" /> All day</label>
  <asp:HiddenField ID="hdnFolder" runat="server" />
</div>
