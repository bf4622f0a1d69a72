namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// A class to hold validation failure information for use by custom error handlers
    /// </summary>
    public class ValidationFailureInfo
    {
        /// <summary>
        /// The unique ID of the control that failed validation.
        /// </summary>
        public string UniqueID { get; set; }
        
        /// <summary>
        /// The error message associated with the control that failed validation.
        /// </summary>
        public string ErrorMessage { get; set; }
    }
}
