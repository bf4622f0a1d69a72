<%@ Control Language="C#" Inherits="Jallavik.Cms.Controls.WebCalendarForms.DisplayTemplate" %>
<%-- How the web calendar shows one event, in its plainest form: its title, place and time. The calendar's
     appointment template sets the event, its appointment and source while binding. --%>
<script runat="server">
    public override Jallavik.Cms.Common.Calendar.WebEventData EventData { get; set; }
    public override Telerik.Web.UI.Appointment AppointmentData { get; set; }
    public override Jallavik.Cms.PermissionData Permissons { get; set; }
    public override Jallavik.Cms.Controls.CalendarProvider.EventRadScheduleProvider.CalendarData Source { get; set; }
</script>
<span class="ekEvent"><span class="ekEventTitle"><%# EventData != null ? HttpUtility.HtmlEncode(EventData.DisplayTitle) : "" %></span>
<span class="ekEventLocation"><%# EventData != null ? HttpUtility.HtmlEncode(EventData.Location) : "" %></span>
<span class="ekEventTime"><%# AppointmentData != null ? AppointmentData.Start.ToString("t") + " - " + AppointmentData.End.ToString("t") : "" %></span></span>
