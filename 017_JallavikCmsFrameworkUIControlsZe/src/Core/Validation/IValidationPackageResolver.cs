/*
 * Contract for finding validation packages: either the one bound to a control, or all of them on a
 * page.
 */
using System.Collections.Generic;

using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation {
    public interface IValidationPackageResolver {
        IValidationPackage GetValidationPackage(Control control);
        List<IValidationPackage> GetAllValidationPackages(Page page);
    }
}
