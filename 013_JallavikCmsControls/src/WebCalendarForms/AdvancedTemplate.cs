/*
 * Bindable template behind the scheduler's advanced insert and edit forms. InstantiateIn loads
 * AdvancedForm.ascx from the application path into the form container and records the container's
 * appointment. ExtractValues later reads the form back through AdvancedFormBase into an ordered
 * dictionary of appointment fields.
 */
namespace Jallavik.Cms.Controls.WebCalendarForms
{
    using System;
    using System.Web.UI;
    using System.Collections.Specialized;

    using global::Telerik.Web.UI;

    abstract class AdvancedTemplate: IBindableTemplate
    {
        protected RadScheduler Owner { get; private set; }
        protected Appointment Appointment { get; private set; }

        protected AdvancedTemplate(RadScheduler owner)
        {
            this.Owner = owner;
        }

        public void InstantiateIn(Control container)
        {
            // Throws InvalidCastException if the container is not a SchedulerFormContainer.
            SchedulerFormContainer advancedContainer = (SchedulerFormContainer)container;
            this.Appointment = advancedContainer.Appointment;
            Jallavik.Cms.ContentAPI api = new Jallavik.Cms.ContentAPI();

            AdvancedFormBase advancedForm = (AdvancedFormBase)container.Page.LoadControl(api.ApplicationPath 
                                                                    + "\\WebCalendar\\DefaultTemplate\\AdvancedForm.ascx");
            // The form becomes a child of the container; ExtractValues expects to find it at
            // Controls[0].
            container.Controls.Add(advancedForm);
            advancedForm.EnableViewState = true;
        }
      
        public virtual IOrderedDictionary ExtractValues(Control container)
        {
            IOrderedDictionary values = new OrderedDictionary();
            // If the first child is not an AdvancedFormBase, the dictionary is returned empty.
            AdvancedFormBase advancedForm = container.Controls[0] as AdvancedFormBase;
            if (advancedForm != null)
            {
                values["FromEditor"] = true;
                values["Title"] = advancedForm.Title;
                values["Location"] = advancedForm.Location;
                values["Subject"] = advancedForm.Subject;
                
                values["Start"] = advancedForm.Start;
                // End is derived rather than read: a Start of 10:00 with a 90-minute EventDuration
                // gives 11:30.
                values["End"] = advancedForm.Start.Add(advancedForm.Range.EventDuration);

                // Folder and AllDay are stored as strings, while IsEventSearchable below is stored
                // as a bool.
                values["Folder"] = advancedForm.Folder.ToString();
                
                values["AllDay"] = advancedForm.AllDay.ToString();
                values["TaxonomyIDs"] = advancedForm.TaxonomyIDs;
                values["MetaData"] = advancedForm.Metadata;
                values["ManualAliasName"] = advancedForm.ManualAliasName;
                values["ManualAliasExtension"] = advancedForm.ManualAliasExtension;
                values["IsEventSearchable"] = advancedForm.IsEventSearchable;
                values["Image"] = advancedForm.Image;
                // Uses the same custom format that AppointmentTemplate writes to the appointment's
                // OriginalStartDateTime attribute.
                values["OriginalStartDateTime"] = advancedForm.OriginalStartDateTime.ToString("yyyy-MM-dd-T-HH:mm:ss");

                if (Owner.RecurrenceSupport)
                {
                    RecurrenceRule rule = RecurrenceRule.FromPatternAndRange(advancedForm.Pattern, advancedForm.Range);
                    // The RecurrenceRule key appears only with recurrence support on, and it holds
                    // an empty string when no rule results.
                    values["RecurrenceRule"] = (rule != null) ? rule.ToString() : string.Empty;
                }
            }
            return values;
        }
    }
}
