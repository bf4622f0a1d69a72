// ReSharper disable CheckNamespace
namespace Jallavik.Cms.Commerce
{
    using System.Collections.Generic;
    using System.Linq;
    using Microsoft.Practices.EnterpriseLibrary.Validation;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Commerce.Data;

    /// <summary>
    /// Represents a credit card type
    /// </summary>
    public class CreditCardType : CommerceBaseObject, ICreditCardType
    {
        #region Member Variables
        private UtilDal UtilDalInstance = null;
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="CreditCardType"/> class
        /// </summary>
        public CreditCardType() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="CreditCardType"/> class
        /// </summary>
        /// <param name="requestInformation">The <see cref="EkRequestInformation"/> object</param>
        public CreditCardType(EkRequestInformation requestInformation) : base(requestInformation) { }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the private data access layer object.
        /// </summary>
        private UtilDal UtilDataAccessLayer
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new System.InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (UtilDalInstance == null)
                {
                    UtilDalInstance = new UtilDal(RequestInformation);
                }

                return UtilDalInstance;
            }
            set
            {
                UtilDalInstance = value;
            }
        }
        #endregion

        #region Public Methods
        #region CRUD Operations

        /// <summary>
        ///  Adds a credit card type to the database.  
        /// </summary>
        /// <param name="creditCardType">The credit card type to add</param>
        /// <returns>The credit card type that was added</returns>
        public CreditCardTypeData Add(CreditCardTypeData creditCardType)
        {
            // check rights for user
            this.CheckUserPermission();
            UtilDataAccessLayer.AddCreditCardType(creditCardType);
            return creditCardType;
        }

        /// <summary>
        ///  Updates modified values of the credit card data to the database.  
        /// </summary>
        /// <param name="creditCardData">The credit card type to updated</param>
        /// <returns>The updated credit card type</returns>
        public CreditCardTypeData Update(CreditCardTypeData creditCardData)
        {
            // check rights for user
            this.CheckUserPermission();

            if (creditCardData.Id > 0)
            {
                UtilDataAccessLayer.UpdateCreditCardType(creditCardData);
            }
            else
            {
                UtilDataAccessLayer.AddCreditCardType(creditCardData);
            }

            return creditCardData;
        }

        /// <summary>
        /// Deletes a credit card type from the database
        /// </summary>
        /// <param name="creditCardTypeId">The credit card type to be deleted</param>
        public void Delete(long creditCardTypeId)
        {
            // check rights for user
            this.CheckUserPermission();

            UtilDataAccessLayer.DeleteCreditCardType(creditCardTypeId);
        }

        /// <summary>
        /// Returns a single credit card instance.
        /// </summary>
        /// <param name="id">The ID of the credit card to retrieve</param>
        /// <returns>The <see cref="CreditCardTypeData"/></returns>
        public CreditCardTypeData GetItem(long id)
        {
            Criteria<CreditCardTypeProperty> criteria = new Criteria<CreditCardTypeProperty>();
            criteria.AddFilter(CreditCardTypeProperty.Id, CriteriaFilterOperator.EqualTo, id);
            
            List<CreditCardTypeData> creditCards = this.GetList(criteria);

            if (creditCards.Count > 0)
            {
                return creditCards[0];
            }

            return null;
        }
        #endregion

        #region GetLists
        /// <summary>
        /// Gets a list of credit card types
        /// </summary>
        /// <param name="criteria">The <see cref="Criteria{CreditCardTypeProperty}"/> to apply</param>
        /// <returns>A list of <see cref="CreditCardTypeData"/> objects</returns>
        public List<CreditCardTypeData> GetList(Criteria<CreditCardTypeProperty> criteria)
        {
            return UtilDataAccessLayer.GetCreditCardList(criteria);
        }

        /// <summary>
        /// Gets a list of accepted credit cards
        /// </summary>
        /// <returns>A list of <see cref="CreditCardTypeData"/> objects</returns>
        public List<CreditCardTypeData> GetAcceptedCreditCardList()
        {
            Criteria<CreditCardTypeProperty> criteria = new Criteria<CreditCardTypeProperty>();
            criteria.AddFilter(CreditCardTypeProperty.IsEnabled, CriteriaFilterOperator.EqualTo, true);

            return this.GetList(criteria);
        }
        #endregion

        #region Validation
        /// <summary>
        /// Checks to see if a credit card is valid
        /// </summary>
        /// <param name="creditCard">The credit card to check</param>
        /// <returns>True if the credit card is valid, false if it's not</returns>
        public bool IsCardValid(CreditCardPayment creditCard, bool requireCCID)
        {
            bool result = true;

            if (creditCard.Number.Length == 0)
            {
                result = false;
            }

            if (requireCCID && creditCard.CCID.Length == 0)
            {
                result = false;
            }

            if (creditCard.ExpirationDate.Month == 0)
            {
                result = false;
            }

            if (creditCard.ExpirationDate.Year == 0)
            {
                result = false;
            }

            if (result)
            {
                result = IsDateValid(creditCard);
            }

            return result;
        }

        /// <summary>
        /// Checks if a credit card is expired by checking the date
        /// </summary>
        /// <param name="creditCard">The credit card to check</param>
        /// <returns>True if the credit card is not expired, false if it is</returns>
        public bool IsDateValid(CreditCardPayment creditCard)
        {
            return !creditCard.ExpirationDate.IsExpired();
        }
        #endregion
        #endregion
    }
}
