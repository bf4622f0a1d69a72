/*
 * Abstract contract for the user control that AdvancedTemplate loads as the advanced form: it
 * casts the loaded control to this type and reads these properties back in ExtractValues. Pattern
 * and Range feed the recurrence rule, and Range.EventDuration sets the event's end, so a null
 * Range makes extraction throw.
 */
namespace Jallavik.Cms.Controls.WebCalendarForms
{
    using System;

    using global::Telerik.Web.UI;

    public abstract class AdvancedFormBase : System.Web.UI.UserControl
    {
        public abstract string Title { get; set; }
        public abstract string Location { get; set; }
        public abstract string Subject { get; set; }
        public abstract Int64 Folder { get; set; }
        public abstract bool AllDay { get; set; }
        public abstract string TaxonomyIDs { get; set; }
        public abstract DateTime OriginalStartDateTime { get; set; }
        public abstract DateTime Start { get; set; }
        public abstract RecurrencePattern Pattern { get; }
        public abstract RecurrenceRange Range { get; }
        public abstract string Metadata { get; }
        public abstract string ManualAliasName { get; set; }
        public abstract string ManualAliasExtension { get; set; }
        public abstract bool IsEventSearchable { get; set; }
        public abstract string Image { get; }
    }
}
