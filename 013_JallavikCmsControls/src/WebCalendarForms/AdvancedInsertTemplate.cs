/*
 * Advanced insert-form template; it adds nothing to AdvancedTemplate beyond a separate type.
 */
namespace Jallavik.Cms.Controls.WebCalendarForms
{
    using System.Web.UI;

    using global::Telerik.Web.UI;

    class AdvancedInsertTemplate : AdvancedTemplate
    {
        public AdvancedInsertTemplate(RadScheduler owner) : base(owner)
        {
        }
    }
}
