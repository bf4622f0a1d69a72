namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of tax classes.
    /// </summary>
    public class TaxClassServiceClient : ServiceClient<ITaxClass>, ITaxClass
    {
        /// <summary>
        /// Initializes a new instance of the TaxClassService service, which in turn initializes the TaxClassServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public TaxClassServiceClient() : base("Commerce/TaxClassService.svc") { }

        /// <summary>
        /// Initializes a new instance of the TaxClassService service, which in turn initializes the TaxClassServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public TaxClassServiceClient(string authenticationToken) : base("Commerce/TaxClassService.svc", authenticationToken) { }

        /// <summary>
        /// Add tax class data.
        /// </summary>
        /// <param name="taxClassData">Tax class data.</param>
        /// <returns>TaxClassData.</returns>
        public TaxClassData Add(TaxClassData taxClassData)
        {
            // Each call opens a channel and closes it in finally, even when the service throws.
            try
            {
                return ServiceInstance.Add(taxClassData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Update tax class data.
        /// </summary>
        /// <param name="taxClassData">Tax class data.</param>
        /// <returns>TaxClassData.</returns>
        public TaxClassData Update(TaxClassData taxClassData)
        {
            try
            {
                return ServiceInstance.Update(taxClassData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete a specific tax class.
        /// </summary>
        /// <param name="id">Class Id.</param>
        public void Delete(long id)
        {
            try
            {
                // Delete is sent without checking IsUsed first; a caller wanting that check must
                // call IsUsed separately.
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return true if tax class is being using.
        /// </summary>
        /// <param name="id">Class Id.</param>
        /// <returns>Boolean.</returns>
        public bool IsUsed(long id)
        {
            try
            {
                // IsUsed and a following Delete run on separate connections, so the answer may
                // change before the delete arrives.
                return ServiceInstance.IsUsed(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a specific tax class.
        /// </summary>
        /// <param name="id">Class Id.</param>
        /// <returns>TaxClassData.</returns>
        public TaxClassData GetItem(long id)
        {
            try
            {
                return ServiceInstance.GetItem(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of tax classes.
        /// </summary>
        /// <param name="criteria">Tax class criteria.</param>
        /// <returns>List of TaxClassData.</returns>
        public List<TaxClassData> GetList(Criteria<TaxClassProperty> criteria)
        {
            try
            {
                // The criteria object is passed through unchanged, and the channel is closed once
                // the list is returned.
                return ServiceInstance.GetList(criteria);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Indicates authenticated EkRequestInformation parameter passed between WCF client and server.
        /// EkRequestInformation includes user's authentication token and user access information.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // This forwards to the base so that interface callers share the client's request
            // information.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
