using System;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Instrumentation;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// API to get CreditCardType related info
    /// </summary>
    public class CreditCardTypeManager : CmsApi<CreditCardTypeManager>
    {
        #region Private Members

        ICreditCardType _ccTypeService;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public CreditCardTypeManager()
            : base()
        { }

        /// <summary>
        /// Creates an CreditCardTypeManager with a differnt mode aside for the ContentAPI.Current
        /// </summary>
        /// <param name="mode"></param>
        public CreditCardTypeManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets a Interface of CreditCardService.
        /// </summary>
        protected ICreditCardType CreditCardService
        {
            get
            {
                if (_ccTypeService == null)
                {
                    _ccTypeService = ObjectFactory.GetCreditCardType(this.RequestInformation);
                }
                return _ccTypeService;
            }
        }
        #endregion

        #region Manager Methods

        /// <summary>
        /// Adds a CreditCardType.
        /// </summary>
        /// <param name="item">CreditCardType to be added.</param>
        /// <returns>The added creditcard.</returns>
        public CreditCardTypeData Add(CreditCardTypeData item)
        {
            try
            {
                return CreditCardService.Add(item);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a CreditCardType.
        /// </summary>
        /// <param name="item">CreditCardType to be updated.</param>
        /// <returns>The updated creditcard.</returns>
        public CreditCardTypeData Update(CreditCardTypeData item)
        {
            try
            {
                return CreditCardService.Update(item);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a Credit Card Type.
        /// </summary>
        /// <param name="id">Id of the Credit Card type to be deleted.</param>
        public void Delete(long id)
        {
            try
            {
                CreditCardService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a Credit Card Type.
        /// </summary>
        /// <param name="id">Id of the Credit Card type.</param>
        /// <returns>Creditcard.</returns>
        public CreditCardTypeData GetItem(long id)
        {
            try
            {
                return CreditCardService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a list of Credit Card Types.
        /// </summary>
        /// <param name="criteria">Credit Card type criteria.</param>
        /// <returns>List of CreditCardTypes.</returns>
        public List<CreditCardTypeData> GetList(CreditCardTypeCriteria criteria)
        {
            try
            {
                return CreditCardService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a list of accepted credit cards.
        /// </summary>
        /// <returns>List of CreditCardTypes.</returns>
        public List<CreditCardTypeData> GetAcceptedCreditCardList()
        {
            try
            {
                return CreditCardService.GetAcceptedCreditCardList();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Validates the credit card expiration date.
        /// </summary>
        /// <param name="creditcard">Credit Card</param>
        /// <returns>True if credit card is valid, otherwise false.</returns>
        public bool IsDateValid(CreditCardPayment creditcard)
        {
            try
            {
                // The card is checked inside the service; this method only adds logging around the
                // call.
                return CreditCardService.IsDateValid(creditcard);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Validates the credit card.
        /// </summary>
        /// <param name="creditcard">Credit Card</param>
        /// <param name="requireCCID">Set whether to require credit card ID (CCID) in validation</param>
        /// <returns>True if credit card is valid, otherwise false.</returns>
        public bool IsCardValid(CreditCardPayment creditcard, bool requireCCID)
        {
            try
            {
                // When requireCCID is true, the service also requires the card ID during
                // validation.
                return CreditCardService.IsCardValid(creditcard, requireCCID);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion

    }
}
