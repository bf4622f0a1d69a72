using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Default validation rules for Jallavik Fields.
    /// </summary>
    [ParseChildren( ChildrenAsProperties = true )]
    public abstract class CoreValidationRules : AllValidationRules
    {
        /// <summary>
        /// Abstract, so it can only be used through a subclass; ChildrenAsProperties lets markup
        /// set rules as nested elements.
        /// </summary>
        protected CoreValidationRules()
        {
        }
    }
}
