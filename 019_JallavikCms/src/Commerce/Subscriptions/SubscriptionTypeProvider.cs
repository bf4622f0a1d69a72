using System;
using System.Configuration.Provider;
using System.Security.Cryptography;
using System.Data;
using Jallavik.Cms.BusinessObjects;
using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Commerce.Subscriptions
{
    /// <summary>
    /// Abstract class for subscription types
    /// </summary>
    public abstract class SubscriptionTypeProvider : ProviderBase
    {
        /// <summary>
        /// Filled lazily by the RequestInformation getter unless a caller sets it first.
        /// </summary>
        private Common.EkRequestInformation _requestInformation;

        /// <summary>
        /// Processing a subscription payment 
        /// </summary>
        /// <param name="orderId">Id of the order</param>
        /// <param name="recurringTransactionId">Id to link other transactions for recurring payment subscriptions</param>
        /// <param name="transactionId">Id of the originating subscription payment.</param>
        public abstract void ProcessSubscription(long orderId, string recurringTransactionId, string transactionId);

        /// <summary>
        /// Cancel a subscription payment
        /// </summary>
        /// <param name="orderId">Id of the order</param>
        /// <param name="recurringTransactionId">Id to link other transactions for recurring payment subscriptions</param>
        public abstract void CancelSubscription(long orderId, string recurringTransactionId);

        /// <summary>
        /// Process a payment error from a subscription
        /// </summary>
        /// <param name="orderId">Id of the order</param>
        /// <param name="recurringTransactionId">Id to link other transactions for recurring payment subscriptions</param>
        public abstract void ProcessPaymentError(long orderId, string recurringTransactionId);

        /// <summary>
        /// Get the Subscription Info for an entry
        /// </summary>
        /// <param name="entryId">Id of the entry</param>
        /// <param name="entryLanguage">Language of the entry</param>
        /// <returns>SubscriptionInfo deserialize object</returns>
        public abstract Object GetItemSubscriptionInfo(long entryId, long entryLanguage);

        /// <summary>
        /// Save The Subscription Info for an entry
        /// </summary>
        /// <param name="entryId">Id of the entry</param>
        /// <param name="entryLanguage">Language of the entry</param>
        /// <param name="subscriptionInfo">SubscriptionInfo serialize object</param>
        /// <param name="transaction">The transaction being used for commit and rollback purposes</param>
        public abstract void SaveSubscriptionInfo(long entryId, long entryLanguage, Object subscriptionInfo, IDbTransaction transaction);

        /// <summary>
        /// Delete the Subscription Info for an entry
        /// </summary>
        /// <param name="entryId">Id of the entry</param>
        /// <param name="entryLanguage">Language of the entry</param>
        /// <param name="transaction">The transaction being used for commit and rollback purposes</param>
        public abstract void DeleteSubscriptionInfo(long entryId, long entryLanguage, IDbTransaction transaction);

        /// <summary>
        /// Validate the Subscription Info for an entry
        /// </summary>
        /// <param name="entryId">Id of the entry</param>
        /// <param name="entryLanguage">Language of the entry</param>
        /// <param name="subscriptionInfo">serialized object</param>
        /// <param name="transaction">The transaction being used for commit and rollback purposes</param>
        public abstract bool ValidateSubscriptionInfo(long entryId, long entryLanguage, Object subscriptionInfo, IDbTransaction transaction);

        /// <summary>
        /// Determines if a user is subscribed to a particalar catalog entry
        /// </summary>
        /// <param name="entryId">Id of the entry</param>
        /// <param name="entryLanguage">Language of the entry</param>
        /// <param name="userId">user id of current user.</param>
        public abstract bool IsSubscribed(long entryId, long entryLanguage, long userId);

        /// <summary>
        /// Determines if a subscription has expired and a new transaction can start
        /// </summary>
        /// <param name="entryId">Id of the entry</param>
        /// <param name="entryLanguage">Language of the entry</param>
        public abstract bool CanReSubscribe(long entryId, long entryLanguage);

        /// <summary>
        /// Initializes the request context provider if it has not been initialized already
        /// </summary>
        public Common.EkRequestInformation RequestInformation
        {
            get
            {
                // A value that is set is kept. Assigning null makes the next get fetch it again
                // from the request info provider.
                if (_requestInformation == null)
                {
                    _requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }
                return _requestInformation;
            }
            set
            {
                _requestInformation = value;
            }
        }

        /// <summary>
        /// Process for the automatic payments of the subscription; does nothing by default
        /// </summary>
        /// <param name="orderId">id of the order</param>
        /// <param name="recurringTransactionId">Id to link other transactions for recurring payment subscriptions</param>
        /// <param name="transactionId">Id of the originating subscription payment.</param>
        public virtual void ProcessSubscriptionPayment(long orderId, string recurringTransactionId, string transactionId)
        {
        }
    }

    /// <summary>
    /// Specialized ProviderCollection for SubscriptionType providers
    /// </summary>
    [Serializable]
    public class SubscriptionTypeProviderCollection : ProviderCollection
    {
        /// <summary>
        /// Adds a SubscriptionType provider to the collection
        /// </summary>
        /// <param name="provider">Provider to add</param>
        public override void Add(ProviderBase provider)
        {
            // Only SubscriptionTypeProvider instances are accepted, so the typed indexer's cast
            // cannot fail on an item that was added.
            if (provider == null)
                throw new ArgumentNullException("provider");

            if (!(provider is SubscriptionTypeProvider))
                throw new ArgumentException("Invalid provider type", "provider");

            // Duplicate names and read-only collections are handled by the base
            // ProviderCollection.Add.
            base.Add(provider);
        }

        /// <summary>
        /// Gets a SubscriptionType provider by name
        /// </summary>
        /// <param name="name">Name of the provider</param>
        /// <returns>The provider with the given name</returns>
        public new SubscriptionTypeProvider this[string name]
        {
            // An unknown name returns null.
            get { return (SubscriptionTypeProvider)base[name]; }
        }
    }
}
