using Jallavik.Cms;
using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.ServiceModel;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// An interface for managing <see cref="CreditCardType"/> objects.
    /// </summary>
    /// <remarks>
    /// <para>This interface provides the ability to retrieve credit card types/information in the Jallavik.Cms application.</para>
    /// <para><see cref="CreditCardTypeManager" /> is the concrete implentation of this interface.</para>
    /// </remarks>
    /// <seealso cref="CreditCardTypeManager" />
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(CreditCardTypeData))]
    [ServiceKnownType(typeof(Criteria<CreditCardTypeProperty>))]
    [ServiceKnownType(typeof(CreditCardPayment))]
    [ServiceKnownType(typeof(List<long>))]
    [ServiceKnownType(typeof(CreditCardTypeCriteria))]
    public interface ICreditCardType : ICmsObject
    {
        /// <summary>
        /// Adds a Credit Card Type to the Jallavik.Cms data store.
        /// </summary>
        /// <param name="creditCardType">CreditCardTypeData.</param>
        [OperationContract(Action = "Add")]
        CreditCardTypeData Add(CreditCardTypeData creditCardType);

        /// <summary>
        /// Updates a Credit Card Type to the Jallavik.Cms data store.
        /// </summary>
        /// <param name="creditCardData">CreditCardTypeData.</param>
        [OperationContract(Action = "Update")]
        CreditCardTypeData Update(CreditCardTypeData creditCardData);

        /// <summary>
        /// Deletes a Credit Card Type from the Jallavik.Cms data store
        /// </summary>
        /// <param name="creditCardTypeId">CreditCardType Id.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long creditCardTypeId);

        /// <summary>
        /// Retrieve a specific credit card object by id from the Jallavik.Cms data store.
        /// </summary>
        /// <param name="id">CreditCardType Id.</param>
        /// <returns>CreditCardTypeData.</returns>
        [OperationContract(Action = "GetItem")]
        CreditCardTypeData GetItem(long id);

        /// <summary>
        /// Retrieve a creditCardTypeList based on criteria.
        /// </summary>
        /// <param name="criteria">Criteria.</param>
        /// <returns>CreditCardTypeData.</returns>
        [OperationContract(Action = "GetList")]
        List<CreditCardTypeData> GetList(Criteria<CreditCardTypeProperty> criteria);

        /// <summary>
        /// Get an accepted credit card list from the Jallavik.Cms data store.
        /// </summary>
        [OperationContract(Action = "GetAcceptedCreditCardList")]
        List<CreditCardTypeData> GetAcceptedCreditCardList();

        /// <summary>
        /// Test if the expiration date of the card is okay.
        /// </summary>
        /// <param name="creditCard">Credit Card.</param>
        /// <returns>Return as to if the credit card is valid.</returns>
        [OperationContract(Action = "IsDateValid")]
        bool IsDateValid(CreditCardPayment creditCard);

        /// <summary>
        /// Test to see if the credit card is valid through the convention test for that card type.
        /// </summary>
        /// <param name="creditCard">Credit Card.</param>
        /// <returns>Return as to if the credit card is valid.</returns>
        [OperationContract(Action = "IsCardValid")]
        bool IsCardValid(CreditCardPayment creditCard, bool requireCCID);
    }
}
