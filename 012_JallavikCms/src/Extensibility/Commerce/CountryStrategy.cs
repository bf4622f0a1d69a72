using System;
using Jallavik.Cms.User;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Extensibility.Commerce
{
    /// <summary>
    /// This class is used to hook into the commerce country events.
    /// </summary>
    public abstract class CountryStrategy : StrategyBase
    {
        /// <summary>
        /// By default no country delete is blocked and no extra work runs on delete.
        /// </summary>
        public CountryStrategy()
            : base()
        {
        }

        /// <summary>
        /// Called to check whether or not a country is able to be deleted
        /// </summary>
        /// <param name="countryId">The ID of the country to be deleted</param>
        /// <param name="args">Additional data available for processing the event</param>
        /// <returns>A bool based on if it is valid</returns>
        public virtual bool OnCanDelete(Int32 countryId, ValidationResults result , CmsEventArgs args)
        {
            // Returning true allows the delete. An override that returns false should add an entry
            // to the ValidationResults passed in, so the caller can show why.
            return true;
        }
        /// <summary>
        /// Called when a country is deleted
        /// </summary>
        /// <param name="countryId">The ID of the country to be deleted</param>
        /// <param name="args">Additional data available for processing the event</param>
        public virtual void OnDelete(Int32 countryId, CmsEventArgs args)
        {

        }
    }
}
