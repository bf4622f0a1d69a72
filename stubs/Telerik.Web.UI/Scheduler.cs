// Stand-in for the scheduler of the Telerik.Web.UI control suite (no package registry serves it).
// A plain WebForms control with the members Jallavik.Cms.Controls calls: it asks its provider for
// the appointments of the visible range and renders them as a plain list, each through the
// appointment template when one is set; the advanced insert and edit forms are the templates,
// instantiated in a form container. No client script, skins, drag and drop or recurrence editing.
namespace Telerik.Web.UI
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    public enum SchedulerViewType { DayView, WeekView, MonthView, TimelineView }

    public enum OverflowBehavior { Auto, Expand, Scroll }

    /// <summary>Settings of one scheduler view.</summary>
    public class SchedulerViewSettings
    {
        public bool UserSelectable { get; set; } = true;
        /// <summary>
        /// Stored but never read: every appointment in range is listed, whereas Telerik's month
        /// view shows at most this many a day and links to the rest.
        /// </summary>
        public int VisibleAppointmentsPerDay { get; set; } = 2;
        public bool AdaptiveRowHeight { get; set; }
    }

    public class AdvancedFormSettings
    {
        /// <summary>
        /// Never read: ShowAdvancedInsertForm and ShowAdvancedEditForm open the form whatever this
        /// says, while Telerik falls back to its inline form when it is off.
        /// </summary>
        public bool Enabled { get; set; } = true;
    }

    /// <summary>Where appointments come from; the scheduler calls it for the visible range.</summary>
    public abstract class SchedulerProviderBase
    {
        public abstract IEnumerable<Appointment> GetAppointments(RadScheduler owner);
        public abstract void Insert(RadScheduler owner, Appointment appointmentToInsert);
        public abstract void Update(RadScheduler owner, Appointment appointmentToUpdate);
        public abstract void Delete(RadScheduler owner, Appointment appointmentToDelete);
    }

    /// <summary>One appointment: an id, a time span, a subject, a recurrence rule and attributes.</summary>
    public class Appointment
    {
        public Appointment() { }

        public Appointment(object id, DateTime start, DateTime end, string subject)
        {
            ID = id; Start = start; End = end; Subject = subject;
        }

        public object ID { get; set; }
        public DateTime Start { get; set; }
        public DateTime End { get; set; }
        public string Subject { get; set; }
        public string Description { get; set; }
        public string RecurrenceRule { get; set; }
        public object RecurrenceParentID { get; set; }
        public string ToolTip { get; set; }
        public string CssClass { get; set; }
        public System.Drawing.Color BackColor { get; set; }
        public RadScheduler Owner { get; set; }
        public AttributeCollection Attributes { get; } = new AttributeCollection(new StateBag(true));
    }

    /// <summary>The control an appointment's template is instantiated in.</summary>
    public class SchedulerAppointmentContainer : Control, INamingContainer
    {
        public SchedulerAppointmentContainer(Appointment appointment) { Appointment = appointment; }
        public Appointment Appointment { get; private set; }
    }

    /// <summary>The control an advanced insert or edit form is instantiated in.</summary>
    public class SchedulerFormContainer : Control, INamingContainer
    {
        public SchedulerFormContainer(Appointment appointment) { Appointment = appointment; }
        public Appointment Appointment { get; private set; }
    }

    public class RadScheduler : WebControl, INamingContainer
    {
        private SchedulerFormContainer _form;

        public RadScheduler() : base(HtmlTextWriterTag.Div) { }

        public SchedulerProviderBase Provider { get; set; }
        public SchedulerViewSettings DayView { get; } = new SchedulerViewSettings();
        public SchedulerViewSettings WeekView { get; } = new SchedulerViewSettings();
        public SchedulerViewSettings MonthView { get; } = new SchedulerViewSettings();
        public SchedulerViewSettings TimelineView { get; } = new SchedulerViewSettings();
        public AdvancedFormSettings AdvancedForm { get; } = new AdvancedFormSettings();
        public ITemplate AppointmentTemplate { get; set; }
        public ITemplate AdvancedInsertTemplate { get; set; }
        public ITemplate AdvancedEditTemplate { get; set; }
        public SchedulerViewType SelectedView { get; set; } = SchedulerViewType.DayView;
        public DateTime SelectedDate { get; set; } = DateTime.Today;
        public CultureInfo Culture { get; set; } = CultureInfo.CurrentCulture;
        public OverflowBehavior OverflowBehavior { get; set; }
        /// <summary>
        /// Never read: appointments are not expanded into occurrences as Telerik does, so
        /// VisibleAppointments tests each one by its own Start and End, and a recurring appointment
        /// shows only where its first span falls.
        /// </summary>
        public bool RecurrenceSupport { get; set; } = true;
        /// <summary>
        /// These two are never read; a form opens only through ShowAdvancedInsertForm or
        /// ShowAdvancedEditForm, whereas in Telerik they make inserting and editing start in the
        /// advanced form instead of the inline one.
        /// </summary>
        public bool StartEditingInAdvancedForm { get; set; }
        public bool StartInsertingInAdvancedForm { get; set; }
        /// <summary>
        /// Skin and the three embedding switches below are stored and never read; Telerik uses them
        /// to pick and embed the control's stylesheets.
        /// </summary>
        public string Skin { get; set; }
        public bool EnableAjaxSkinRendering { get; set; }
        public bool EnableEmbeddedBaseStylesheet { get; set; }
        public bool EnableEmbeddedSkins { get; set; }
        public string OnClientAppointmentInserting { get; set; }
        public string OnClientAppointmentEditing { get; set; }

        /// <summary>First day shown: the selected date, its week's first day, or its month's first day.</summary>
        public DateTime VisibleRangeStart
        {
            get
            {
                DateTime day = SelectedDate.Date;
                if (SelectedView == SchedulerViewType.WeekView)
                {
                    int back = ((int)day.DayOfWeek - (int)Culture.DateTimeFormat.FirstDayOfWeek + 7) % 7;
                    return day.AddDays(-back);
                }
                if (SelectedView == SchedulerViewType.MonthView)
                {
                    return new DateTime(day.Year, day.Month, 1);
                }
                return day;
            }
        }

        /// <summary>The moment after the last day shown.</summary>
        public DateTime VisibleRangeEnd
        {
            get
            {
                if (SelectedView == SchedulerViewType.WeekView) return VisibleRangeStart.AddDays(7);
                if (SelectedView == SchedulerViewType.MonthView) return VisibleRangeStart.AddMonths(1);
                return VisibleRangeStart.AddDays(1);
            }
        }

        public void ShowAdvancedInsertForm(DateTime start)
        {
            ShowForm(AdvancedInsertTemplate, new Appointment(null, start, start.AddHours(1), string.Empty));
        }

        public void ShowAdvancedEditForm(Appointment appointment)
        {
            ShowForm(AdvancedEditTemplate, appointment);
        }

        private void ShowForm(ITemplate template, Appointment appointment)
        {
            if (_form != null) Controls.Remove(_form);
            appointment.Owner = this;
            _form = new SchedulerFormContainer(appointment);
            Controls.Add(_form);
            if (template != null) template.InstantiateIn(_form);
        }

        /// <summary>The appointments of the visible range, earliest first.</summary>
        public IList<Appointment> VisibleAppointments()
        {
            List<Appointment> list = new List<Appointment>();
            if (Provider == null) return list;
            foreach (Appointment a in Provider.GetAppointments(this))
            {
                if (a.Start < VisibleRangeEnd && a.End >= VisibleRangeStart)
                {
                    a.Owner = this;
                    list.Add(a);
                }
            }
            list.Sort((x, y) => x.Start.CompareTo(y.Start));
            return list;
        }

        protected override void CreateChildControls()
        {
            foreach (Appointment a in VisibleAppointments())
            {
                SchedulerAppointmentContainer c = new SchedulerAppointmentContainer(a);
                Controls.Add(c);
                if (AppointmentTemplate != null)
                {
                    AppointmentTemplate.InstantiateIn(c);
                    c.DataBind();
                }
                else
                {
                    c.Controls.Add(new LiteralControl(System.Web.HttpUtility.HtmlEncode(a.Subject)));
                }
            }
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            if (string.IsNullOrEmpty(CssClass)) CssClass = "RadScheduler";
            base.AddAttributesToRender(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            EnsureChildControls();
            writer.Write("<div class=\"rsHeader\">" + System.Web.HttpUtility.HtmlEncode(
                VisibleRangeStart.ToString("D", Culture)) + "</div><ul class=\"rsContent\">");
            foreach (Control c in Controls)
            {
                SchedulerAppointmentContainer a = c as SchedulerAppointmentContainer;
                if (a == null) continue;
                writer.Write("<li class=\"rsApt\" title=\"" + System.Web.HttpUtility.HtmlAttributeEncode(a.Appointment.Start.ToString("g", Culture)) + "\">");
                a.RenderControl(writer);
                writer.Write("</li>");
            }
            writer.Write("</ul>");
            if (_form != null) _form.RenderControl(writer);
        }
    }
}
