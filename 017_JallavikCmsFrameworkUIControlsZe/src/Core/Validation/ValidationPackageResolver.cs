using System.Linq;
using System.Collections.Generic;

using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// The ValidationPackageResolver resolved IValidationPackage objects from a page's Validators collection.
    /// </summary>
    public class ValidationPackageResolver : IValidationPackageResolver
    {
        #region Public Methods

        /// <summary>
        /// Implements the GetValidationPackage method of the IValidationPackageResolver.
        /// Used to retrieve resolve a IValidationPackage object associated with a specific control on a page's Validator collection. 
        /// </summary>
        /// <param name="control">The validated control.</param>
        /// <returns>The IValidationPackage object bound to the control that was passed in.</returns>
        public IValidationPackage GetValidationPackage(Control control)
        {
			// Stays null when the control, its page or the page's validator collection is missing,
			// so callers must accept a null result.
			IValidationPackage validationPackageForControl = null;
            // leverage the page's collection of validators instead of our own cache lookup
			if (control != null && control.Page != null && control.Page.Validators != null)
            {
                // Only validators that are also validation packages can be matched; plain page
                // validators are passed over.
                foreach (IValidator possiblePackage in control.Page.Validators)
                {
                    var castedValidator = possiblePackage as IValidationPackage;
                    // Matching is by UniqueID, which is unique across naming containers, so two
                    // controls with the same ID in different containers are not confused.
                    if (castedValidator != null && castedValidator.ControlToValidateUniqueID == control.UniqueID)
                    {
                        validationPackageForControl = castedValidator;
                        // The first matching package wins; any later package for the same control
                        // is ignored.
                        break;
                    }
                }
            }
            return validationPackageForControl;
        }//eom

        /// <summary>
        /// Implements the GetAllValidationPackages method of the IValidationPackageResolver.
        /// Used to retrieve the page's Validator collection filtered by IValidationPackages. 
        /// </summary>
        /// <param name="page">The source page.</param>
        /// <returns>A collection of IValidationPackages.</returns>
        public List<IValidationPackage> GetAllValidationPackages(Page page)
        {
            var validationPackages = new List<IValidationPackage>();
            // The page itself is not checked for null, so a null page throws here rather than
            // returning an empty list.
            if (page.Validators != null)
            {
                foreach (IValidator possiblePackage in page.Validators)
                {
                    var castedValidator = possiblePackage as IValidationPackage;
                    // Validators that are not packages are left out, so the result may be empty
                    // but is never null.
                    if (castedValidator != null)
                    {
                        validationPackages.Add(castedValidator);
                    }
                }
            }
            return validationPackages;
        }//eom

        #endregion
    }//eoc
}//ens
