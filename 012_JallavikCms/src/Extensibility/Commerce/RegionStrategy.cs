using Jallavik.Cms.User;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Extensibility.Commerce
{
    /// <summary>
    /// This class is used to hook into the commerce region events.
    /// </summary>
    public abstract class RegionStrategy : StrategyBase
    {
        /// <summary>
        /// Same pattern as CountryStrategy, except region IDs are long while country IDs are Int32.
        /// </summary>
        public RegionStrategy()
            : base()
        {
        }

        /// <summary>
        /// Called to check whether or not a Region is able to be deleted
        /// </summary>
        /// <param name="regionId">The ID of the Region to be deleted</param>
        /// <param name="args">Additional data available for processing the event</param>
        /// <returns>A bool based on if it is valid</returns>
        public virtual bool OnCanDelete(long regionId, ValidationResults result, CmsEventArgs args)
        {
            // True allows the delete. A veto should also record its reason in the
            // ValidationResults argument.
            return true;
        }
        /// <summary>
        /// Called when a region is deleted
        /// </summary>
        /// <param name="regionId">The ID of the region to be deleted</param>
        /// <param name="args">Additional data available for processing the event</param>
        public virtual void OnDelete(long regionId, CmsEventArgs args)
        {

        }
    }
}
