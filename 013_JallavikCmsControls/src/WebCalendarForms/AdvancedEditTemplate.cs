/*
 * Advanced edit-form template for RadScheduler; all behavior comes from AdvancedTemplate, so edit
 * and insert load the same form.
 */
namespace Jallavik.Cms.Controls.WebCalendarForms
{
    using System.Web.UI;

    using global::Telerik.Web.UI;

    class AdvancedEditTemplate : AdvancedTemplate
    {
        private const string ExceptionsResetAttributeKey = "__ExceptionsReset";

        public AdvancedEditTemplate(RadScheduler owner) : base(owner)
        {
        }
    }
}
