namespace Jallavik.Cms.Extensions
{
    using System;
    using Jallavik.Cms.BusinessObjects.CampaignManagement;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Extensibility.Content;
    using Jallavik.DxH.Common.Events;
    using Jallavik.DxH.Common.Objects;

    /// <summary>
    /// The site's form strategy (019's "Form" list, which 044's EkModule runs on every submission):
    /// a submitted form is handed to the DxH hub as the event "Form|{id}|{language}_OnSubmit.event",
    /// the event that DXHFormManager associates with the workflow of a form mapped to a connector,
    /// with the submitted values (by field name) as the form's object "Form|{id}|{language}".
    /// </summary>
    public class DxHFormStrategy : FormStrategy
    {
        public override void OnAfterSubmit(FormData formData, FormSubmittedData submittedFormData, string formXml, CmsEventArgs eventArgs)
        {
            var form = new ObjectInstance { DefinitionId = string.Format("Form|{0}|{1}", formData.Id, formData.LanguageId) };
            foreach (FormFieldDataItem item in submittedFormData.DataItems ?? new FormFieldDataItem[0])
            {
                form.Values[item.FieldName] = Convert.ToString(item.DataValue);
            }
            DxHEvents.Raise(form.DefinitionId + "_OnSubmit.event", form);
        }
    }

    /// <summary>The DxH strategies' way to the hub.</summary>
    internal static class DxHEvents
    {
        /// <summary>
        /// Raises the event at the hub of the stored DxH connection. Where the hub cannot be
        /// reached (no connection stored, the hub down), the failure is logged and the CMS event
        /// goes on.
        /// </summary>
        public static void Raise(string eventId, ObjectInstance payload)
        {
            try
            {
                var client = new DxHEventManagerClient();
                try
                {
                    client.RaiseEvent(new EventInstance { Id = eventId, Payload = payload });
                }
                finally
                {
                    client.CloseService();
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
            }
        }
    }
}
