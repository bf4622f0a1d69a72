/*
 * A validator that groups other IValidator instances for one control, identified by
 * ControlToValidateUniqueID. ValidationPackageResolver compares that value with a control's
 * UniqueID to find the package.
 */
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public interface IValidationPackage : IValidator {
        void Add(IValidator validator);
        void Remove(IValidator validator);
        void RemoveAllValidators();
        void ClearPageLevelError();
        new string ErrorMessage { get; set; }
        new bool IsValid { get; set; }
        string ControlToValidateUniqueID { get; set; }
        void Validate();
        event ValidationErrorHandler ErrorHandler;
        string ValidationGroup { get; set; }
    }
}
