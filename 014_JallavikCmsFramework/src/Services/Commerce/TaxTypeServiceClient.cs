namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of tax types.
    /// </summary>
    public class TaxTypeServiceClient : ServiceClient<ITaxType>, ITaxType
    {
        /// <summary>
        /// Initializes a new instance of the TaxTypeService service, which in turn initializes the TaxTypeServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public TaxTypeServiceClient() : base("Commerce/TaxTypeService.svc") { }

        /// <summary>
        /// Initializes a new instance of the TaxTypeService service, which in turn initializes the TaxTypeServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public TaxTypeServiceClient(string authenticationToken) : base("Commerce/TaxTypeService.svc", authenticationToken) { }

        /// <summary>
        /// Add tax type data.
        /// </summary>
        /// <param name="taxTypeData">Tax type data.</param>
        /// <returns>TaxTypeData.</returns>
        public TaxTypeData Add(TaxTypeData taxTypeData)
        {
            // Each call opens its own channel and closes it in finally, so there is no shared
            // connection state between calls.
            try
            {
                return ServiceInstance.Add(taxTypeData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Update a specific tax type data.
        /// </summary>
        /// <param name="taxTypeData">Tax type data.</param>
        /// <returns>TaxTypeData.</returns>
        public TaxTypeData Update(TaxTypeData taxTypeData)
        {
            try
            {
                return ServiceInstance.Update(taxTypeData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete a specific tax type.
        /// </summary>
        /// <param name="id">Tax type Id.</param>
        public void Delete(long id)
        {
            try
            {
                // A failure in the remote delete is passed to the caller once the channel has been
                // closed.
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a specific tax type.
        /// </summary>
        /// <param name="id">Tax type Id.</param>
        /// <returns>TaxTypeData.</returns>
        public TaxTypeData GetItem(long id)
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
        /// Return a list of tax types.
        /// </summary>
        /// <param name="criteria">Tax type criteria.</param>
        /// <returns>List of TaxTypeData.</returns>
        public List<TaxTypeData> GetList(Criteria<TaxTypeProperty> criteria)
        {
            try
            {
                // The criteria object is passed through as it is, and the list comes back before
                // the channel is closed.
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
            // This forwards to the base request information, so both ways of reaching it stay in
            // step.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
