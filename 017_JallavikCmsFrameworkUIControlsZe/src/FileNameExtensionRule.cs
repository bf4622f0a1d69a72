using ValidationFileNameExtensionRule = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.FileNameExtensionRule;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A JavaScript Validation Rule that validates a filename extension from a file upload control.
    /// </summary>
    public class FileNameExtensionRule : CoreValidationRules
    {
        /// <summary>
        /// Wraps the underlying core rule; the cast yields null if ValidationRule has been replaced
        /// by a different rule type.
        /// </summary>
        protected ValidationFileNameExtensionRule FileNameExtRule
        {
            get { return this.ValidationRule as ValidationFileNameExtensionRule; }
            set { this.ValidationRule = value; }
        }

        public FileNameExtensionRule()
            : base()
        {
            FileNameExtRule = new ValidationFileNameExtensionRule("", "");
        }

        /// <summary>
        /// With both defaults omitted this matches the parameterless constructor except it skips
        /// the explicit base call.
        /// </summary>
        public FileNameExtensionRule(string allowedExtensions = "", string errorMessage = "")
        {
            FileNameExtRule = new ValidationFileNameExtensionRule(allowedExtensions, errorMessage);
        }

        /// <summary>
        /// A comma-delimited string of allowable extensions. eg. ".jpg,.gif"
        /// </summary>
        public string AllowedExtensions
        {
            get { return FileNameExtRule.AllowedExtensions; }
            set { FileNameExtRule.AllowedExtensions = value; }
        }

    }
}
