/*
 * Abstract contract for the appointment display user control; AppointmentTemplate casts the loaded
 * control to this type and sets these four properties when it binds.
 */
namespace Jallavik.Cms.Controls.WebCalendarForms
{
    using System.Web.UI;

    using global::Telerik.Web.UI;

    using Controls.CalendarProvider;

    using Jallavik.Cms.Common.Calendar;

    public abstract class DisplayTemplate : System.Web.UI.UserControl
    {
        public abstract WebEventData EventData { get; set; }
        public abstract Appointment AppointmentData { get; set; }
        public abstract PermissionData Permissons { get; set; }
        public abstract EventRadScheduleProvider.CalendarData Source { get; set; }
    }
}
