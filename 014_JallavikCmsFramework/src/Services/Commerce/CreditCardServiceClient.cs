namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of credit cards.
    /// </summary>
    public class CreditCardServiceClient : ServiceClient<ICreditCardType>, ICreditCardType
    {
        /// <summary>
        /// Initializes a new instance of the CreditCardService service, which in turn initializes the CreditCardServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public CreditCardServiceClient() : base("Commerce/CreditCardService.svc") { }

        /// <summary>
        /// Initializes a new instance of the CreditCardService service, which in turn initializes the CreditCardServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public CreditCardServiceClient(string authenticationToken) : base("Commerce/CreditCardService.svc", authenticationToken) { }

        /// <summary>
        /// Add a CreditCardTypeData record and its multiple languages data from CreditCardTypeData.
        /// </summary>
        /// <param name="item">CreditCardTypeData.</param>
        /// <returns>CreditCardTypeData.</returns>
        public CreditCardTypeData Add(CreditCardTypeData item)
        {
            // The finally block closes the channel after every call, so each call opens its own
            // connection and none is left open between calls.
            try
            {
                // The result is taken before the finally block runs, so the caller still gets it
                // after the channel is closed.
                return ServiceInstance.Add(item);
            }
            finally
            {
                // This runs whether the remote call returns or throws, and an exception from the
                // call still reaches the caller afterwards.
                CloseService();
            }
        }

        /// <summary>
        /// Update a CreditCardTypeData record and its language data from CreditCardTypeData.
        /// </summary>
        /// <param name="item">CreditCardTypeData.</param>
        /// <returns>CreditCardTypeData.</returns>
        public CreditCardTypeData Update(CreditCardTypeData item)
        {
            try
            {
                return ServiceInstance.Update(item);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete a CreditCardTypeData record and its language data based on CreditCardTypeData.Id.
        /// </summary>
        /// <param name="id">CreditCardTypeData.Id.</param>
        public void Delete(long id)
        {
            try
            {
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return CreditCardTypeData record based on CreditCardTypeData.Id corresponsing to the currently
        /// set UserLanguage.
        /// </summary>
        /// <param name="id">CreditCardTypeData.Id.</param>
        /// <returns>CreditCardTypeData.</returns>
        public CreditCardTypeData GetItem(long id)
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
        /// Return CreditCardTypeData and its language specific information based on criteria.
        /// </summary>
        /// <param name="criteria">Criteria.</param>
        /// <returns>List of CreditCardTypeData.</returns>
        public List<CreditCardTypeData> GetList(Criteria<CreditCardTypeProperty> criteria)
        {
            try
            {
                return ServiceInstance.GetList(criteria);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of accepted CreditCardTypeData and its language specific information.
        /// </summary>
        /// <returns>List of CreditCardTypeData.</returns>
        public List<CreditCardTypeData> GetAcceptedCreditCardList()
        {
            try
            {
                return ServiceInstance.GetAcceptedCreditCardList();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Returns true if the credit card expiration date is valid.
        /// </summary>
        /// <param name="creditcard">Credit card.</param>
        /// <returns>Boolean.</returns>
        public bool IsDateValid(CreditCardPayment creditcard)
        {
            // Checking the date alone is a separate remote call from IsCardValid, and it is also
            // followed by a close.
            try
            {
                return ServiceInstance.IsDateValid(creditcard);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return true if the provided card info is valid based on type, number, and date.
        /// </summary>
        /// <param name="creditcard">Credit card info.</param>
        /// <param name="requireCCID">Require CCID.</param>
        /// <returns>Boolean.</returns>
        public bool IsCardValid(CreditCardPayment creditcard, bool requireCCID)
        {
            try
            {
                // The requireCCID flag goes to the service unchanged; this client does no checks
                // of its own on the card.
                return ServiceInstance.IsCardValid(creditcard, requireCCID);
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
            // The explicit interface member forwards to the base state, so callers using
            // ICmsObject and the base class see the same request information.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
