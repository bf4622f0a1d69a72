using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Commerce.Helpers
{
    /// <summary>
    /// The validation helpers the commerce objects call on a validation result.
    /// </summary>
    public static class ValidationResultsExtensions
    {
        /// <summary>
        /// All messages of the result, joined as EkFunctions.GetAllValidationMessages joins them.
        /// </summary>
        public static string GetAllValidationMessages(this ValidationResults results)
        {
            return EkFunctions.GetAllValidationMessages(results);
        }
    }
}
