using System.Linq;

namespace Jallavik.Cms.Extensibility.Content
{
    /// <summary>
    /// Provides a base class for Form extensibility points.
    /// Create a class that inherits from this class and code your 
    /// custom logic into the appropriate methods.
    /// </summary>
    public abstract class FormStrategy : StrategyBase
    {
        /// <summary>
        /// Form hooks get the form definition, the submitted values and the form XML.
        /// </summary>
        public FormStrategy()
            : base()
        {
        }

        /// <summary>
        /// Runs before a submission is processed; the same three values are passed to
        /// OnAfterSubmit.
        /// </summary>
        public virtual void OnBeforeSubmit(FormData formData, FormSubmittedData submittedFormData, string formXml, CmsEventArgs eventArgs) { }

        public virtual void OnAfterSubmit(FormData formData, FormSubmittedData submittedFormData, string formXml, CmsEventArgs eventArgs) { }

    }
}
