using System;
using Jallavik.Cms.Analytics.Providers;
using Jallavik.Cms.Analytics.InternalSupport.DAL;
using Jallavik.Cms.Common;
using System.Data.SqlClient;

namespace Jallavik.Cms.Analytics.InternalSupport.DAL
{
    /// <summary>
    /// A factory for internal data access components. 
    /// </summary>
    public static class EventDalFactory
    {
        /// <summary>
        /// Creates an <see cref="IBusinessAnalyticsEventDal"/> component using the current infrastructure 
        /// configuration.
        /// </summary>
        /// <param name="requestInformation"></param>
        /// <returns>
        /// An <see cref="IBusinessAnalyticsEventDal"/> component.
        /// </returns>
        public static IBusinessAnalyticsEventDal CreateEventDal(EkRequestInformation requestInformation)
        {
            // When a provider is configured, logging goes through the provider via a wrapper;
            // otherwise the database DAL is used directly.
            if (BusinessAnalyticsEventProviderManager.HasProviders())
            {
                var provider = BusinessAnalyticsEventProviderManager.Provider;

                if (provider != null)
                {
                    // RequestInformation and the DAL are given to the provider before the wrapper
                    // is used, so the provider can fall back to database logging; the provider is
                    // shared, so these values belong to the last caller.
                    provider.RequestInformation = requestInformation;
                    var businessAnalyticsEventDal = new BusinessAnalyticsEventDal(requestInformation);
                    var wrapper = new EventDalWrapper(provider);
                    provider.BusinessAnalyticsEventDal = businessAnalyticsEventDal;
                    return wrapper;
                }
            }

            // Also reached when HasProviders is true but Provider is null.
            return new BusinessAnalyticsEventDal(requestInformation);
        }
    }

    /// <summary>
    /// Wrapper class for an <see cref="IBusinessAnalyticsEventDal"/> that uses
    /// a provider behind the scenes.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Analytics.InternalSupport.DAL.IBusinessAnalyticsEventDal"/>
    internal class EventDalWrapper : IBusinessAnalyticsEventDal
    {
        /// <summary>
        /// The wrapper is a thin wrapper that implicitely calls the 
        /// provider to invoke the method, so we don't need to insert
        /// the jallavik "surround" code.
        /// </summary>
        private BusinessAnalyticsEventProvider _provider;

        /// <summary>
        /// A private parameterless constructor, so the wrapper cannot be created without a provider.
        /// </summary>
        private EventDalWrapper()
        {

        }

        /// <summary>
        /// The default constructor for the Wrapper. It will use the
        /// provider it is passed to implement the interface.
        /// </summary>
        /// <param name="provider"></param>
        public EventDalWrapper(BusinessAnalyticsEventProvider provider)
        {
            // Failing here stops a wrapper from holding a null provider and throwing later on
            // every Log call.
            if (provider == null)
                throw new ArgumentException("BusinessAnalyticsEventProvider cannot be null");

            _provider = provider;
        }

        #region IBusinessAnalyticsEventDal Members

        /// <summary>
        /// This method calls the provider's Log method.
        /// </summary>
        /// <param name="eventObject">The analytics event data to log.</param>
        public void Log(Jallavik.Cms.Framework.Analytics.BusinessAnalytics.IAnalyticsEventData eventObject)
        {
            // Every call is passed straight to the provider with no extra handling, so exceptions
            // from the provider reach the caller.
            _provider.Log(eventObject);
        }

        #endregion
    }
}
