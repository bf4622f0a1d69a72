/*
 * Renders each scheduler appointment with a DisplayTemplate user control and fills that control
 * with the matching calendar event when it is data-bound. InstantiateIn loads the provider's
 * display template path, or the default Display.ascx when there is none, and hooks DataBinding.
 * The handler resolves the event from the appointment ID through the provider's VisibleEvents; if
 * the event is absent, it loads it through WebEventManager and adds it there. The ContentAPI and
 * WebCalendar are created lazily and shared by every appointment rendered by one template
 * instance.
 */
namespace Jallavik.Cms.Controls.WebCalendarForms
{
    using System;
    using System.Web.UI;

    using global::Telerik.Web.UI;

    using Controls.CalendarProvider;

    using Jallavik.Cms;


    class AppointmentTemplate : ITemplate
    {
        RadScheduler _owner = null;
        Jallavik.Cms.ContentAPI _capi = null;

        Jallavik.Cms.Content.Calendar.WebCalendar _wc = null;

        /// <summary>
        /// First access also creates contentApi, since the calendar is built from its
        /// RequestInformationRef.
        /// </summary>
        protected Jallavik.Cms.Content.Calendar.WebCalendar webCalendar
        {
            get
            {
                if (_wc == null)
                {
                    _wc = new Jallavik.Cms.Content.Calendar.WebCalendar(contentApi.RequestInformationRef);
                }
                return _wc;
            }
        }

        protected Jallavik.Cms.ContentAPI contentApi
        {
            get
            {
                if (_capi == null)
                {
                    _capi = new Jallavik.Cms.ContentAPI();
                }
                return _capi;
            }
        }

        public AppointmentTemplate(RadScheduler owner)
        {
            _owner = owner;
        }

        void ITemplate.InstantiateIn(Control container)
        {
            string template = "";
            // A provider of any other type leaves the template empty, so the default path is used.
            EventRadScheduleProvider provider = _owner.Provider as EventRadScheduleProvider;
            if (provider != null )
            {
                template = provider.displayTemplatePath;
            }

            if (template == "")
            {
                template = contentApi.ApplicationPath + "\\WebCalendar\\DefaultTemplate\\Display.ascx";
            }

            DisplayTemplate d = (DisplayTemplate) _owner.Page.LoadControl(template);
            // Event data is attached when the display control is data-bound, not when it is
            // created.
            d.DataBinding += new System.EventHandler(this.template_DataBinding);

            container.Controls.Add(d);
        }

        private void template_DataBinding(object sender, EventArgs e)
        {
            
            DisplayTemplate display = (DisplayTemplate)sender;
            EventRadScheduleProvider.EventInfo matchingEvent = null;
            // The cast throws if the display's parent is not a SchedulerAppointmentContainer.
            global::Telerik.Web.UI.Appointment appointment = ((SchedulerAppointmentContainer)display.Parent).Appointment;
            
            if (appointment != null && appointment.ID != null && appointment.ID.ToString() != "" )
            {
                // Only the part before the first '_' is the key: an ID of "K_2" gives "K", so IDs
                // sharing that prefix resolve to one event.
                string strEventKey = appointment.ID.ToString().Split('_')[0];
                // Stored in the format AdvancedTemplate.ExtractValues uses for
                // OriginalStartDateTime.
                appointment.Attributes.Add("OriginalStartDateTime", appointment.Start.ToString("yyyy-MM-dd-T-HH:mm:ss"));

                // Unlike in InstantiateIn, this cast throws for a provider of another type; the
                // null check only covers a missing provider.
                EventRadScheduleProvider provider = (EventRadScheduleProvider)_owner.Provider;

                if (provider != null)
                {
                    matchingEvent = provider.VisibleEvents.Find(ei => ei.ToString() == strEventKey);

                    if (matchingEvent == null)
                    {
                        //Not currently visible- create new EventInfo
                        Int64 folder = 0;
                        Int64 ID = 0;
                        int language = 0;

                        // If the key cannot be parsed, matchingEvent stays null and the display
                        // receives no event data.
                        if (EventRadScheduleProvider.EventInfo.ExtractContentID(strEventKey, out folder, out ID, out language))
                        {
                            Jallavik.Cms.Common.Calendar.WebEventData eventData = webCalendar.WebEventManager.GetItem(ID, language);

                            // The data source is the first one whose FolderID equals the parsed
                            // folder, or null when none does.
                            matchingEvent = new EventRadScheduleProvider.EventInfo(provider.DataSources.Find(cd => cd.FolderID == folder), eventData);
                            // Caching the event in VisibleEvents lets later bindings with the same
                            // key find it without another load.
                            provider.VisibleEvents.Add(matchingEvent);
                        }
                    }

                    if (matchingEvent != null)
                    {
                        display.EventData = matchingEvent.EventDefinition;

                        // When editing is not allowed, the display gets a default-constructed
                        // PermissionData in place of what it had.
                        if (!provider.AllowEditing)
                        {
                            display.Permissons = new PermissionData();
                        }

                        display.Source = matchingEvent.Source;
                        display.AppointmentData = appointment;
                    }
                }
            }
        }
    }
}
