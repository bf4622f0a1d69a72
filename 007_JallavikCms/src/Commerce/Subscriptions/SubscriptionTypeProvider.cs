/*
 * Abstract base for subscription type providers. Methods taking an order id react to order events
 * (processing, cancellation, payment error). Methods taking an entry id and language store, read,
 * delete and validate the entry's subscription info, decide whether it can be bought again, and
 * check whether a user holds it.
 */
using System.Configuration.Provider;
using System.Data;

namespace Jallavik.Cms.Commerce.Subscriptions {
    public abstract class SubscriptionTypeProvider : ProviderBase {
        /// <summary>
        /// Fetched for the current request on each access.
        /// </summary>
        protected Jallavik.Cms.Common.EkRequestInformation RequestInformation {
            get {
                return ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            }
        }

        public abstract bool CanReSubscribe(long entryId, long entryLanguage);
        public abstract void ProcessSubscription(long orderId, string recurringTransactionId, string transactionId);
        public abstract void CancelSubscription(long orderId, string recurringTransactionId);
        public abstract void ProcessPaymentError(long orderId, string recurringTransactionId);
        public abstract void SaveSubscriptionInfo(long entryId, long entryLanguage, object subscriptionInfo, IDbTransaction transaction);
        public abstract void DeleteSubscriptionInfo(long entryId, long entryLanguage, IDbTransaction transaction);
        /// <summary>
        /// Returns object; callers cast it to the provider's concrete info type.
        /// </summary>
        public abstract object GetItemSubscriptionInfo(long entryId, long entryLanguage);
        public abstract bool ValidateSubscriptionInfo(long entryId, long entryLanguage, object subscriptionInfo, IDbTransaction transaction);
        public abstract bool IsSubscribed(long entryId, long entryLanguage, long userId);
    }
}
