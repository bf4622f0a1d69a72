/*
 * Delegate signature for validation error events; IValidationPackage.ErrorHandler is declared with
 * this type.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public delegate void ValidationErrorHandler(object sender, ValidationErrorHandlerEventArgs e);

}
