/*
 * Turns paid orders for membership catalog entries into user group membership, and undoes it on
 * cancellation or payment failure. Each lifecycle method loads the order through OrderManager and
 * gathers one MembershipSubscriptionInfo per membership line via GetOrderSubscriptionInfo. It then
 * picks a group from the customer's IsMemberShip flag: membership users go to MemberGroupId, other
 * users to AuthorGroupId when it is above zero. The per-entry info is saved, read and deleted
 * through a CatalogDal built on the current request information. User and OrderManager are created
 * lazily and shared across calls on the same instance, and the lifecycle methods clear User first
 * so each run works on a newly built EkUser.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.User;
using System.Collections.Generic;
using System.Data;
using System.Globalization;

namespace Jallavik.Cms.Commerce.Providers.Subscriptions {
    public class MembershipSubscriptionProvider : Jallavik.Cms.Commerce.Subscriptions.SubscriptionTypeProvider {
        /// <summary>
        /// Shared by all methods of this instance; the order-driven methods set it to null so the
        /// User getter rebuilds it.
        /// </summary>
        private Jallavik.Cms.User.EkUser _user = null;
        private IOrderManager _orderManager = null;

        public MembershipSubscriptionProvider() {
        }

        /// <summary>
        /// Builds an EkUser from the base RequestInformation on the first read after the field is
        /// null, then returns that same instance until it is set again.
        /// </summary>
        public Jallavik.Cms.User.EkUser User {
            get {
                if (_user == null) {
                    _user = new Jallavik.Cms.User.EkUser(base.RequestInformation);
                }
                return _user;
            }
            set {
                _user = value;
            }
        }

        /// <summary>
        /// Created from ObjectFactory on first read. The setter lets another IOrderManager be
        /// supplied, and setting null makes the next read create one again.
        /// </summary>
        public IOrderManager OrderManager {
            get {
                if (_orderManager == null) {
                    _orderManager = Jallavik.Cms.ObjectFactory.GetOrderManager();
                }
                return _orderManager;
            }
            set {
                _orderManager = value;
            }
        }

        /// <summary>
        /// Overwrites both the user id and the caller id of the given request information with the
        /// internal admin constant. Both processing methods call it on User's request information
        /// right after resetting User, before any user lookup or group change.
        /// </summary>
        private void SetAdmin(EkRequestInformation requestInformation) {
            requestInformation.UserId = EkConstants.InternalAdmin;
            requestInformation.CallerId = EkConstants.InternalAdmin;
        }
        /// <summary>
        /// Ignores the entry and language and answers false for every entry.
        /// </summary>
        public override bool CanReSubscribe(long entryId, long entryLanguage) {
            // member subscriptions can't be repurchased if currently active!
            return false;
        }
        /// <summary>
        /// Adds the customer to a group for each membership line of the order, without checking
        /// existing membership. A customer that cannot be found (null or id below 1) stops the run
        /// with a warning before any group change. A null info in the list also stops the run, but
        /// groups already added for earlier lines stay.
        /// </summary>
        public override void ProcessSubscription(long orderId, string recurringTransactionId, string transactionId) {
            OrderData order = OrderManager.GetItem(orderId);
            // Clearing the field forces the next User read to build a fresh EkUser, whose request
            // information SetAdmin then changes.
            User = null;
            SetAdmin(User.RequestInformation);
            UserData data = User.GetUserDataById(order.Customer.Id);
            if (data == null || data.Id < 1) {
                Log.WriteWarning(string.Format(CultureInfo.CurrentCulture, "ProcessSubscriptionPayment:User not found for order {0}", orderId));
                return;
            }
            List<Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo> items = GetOrderSubscriptionInfo(order);
            for (int i = 0; i < items.Count; i++) {
                Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo info = items[i];
                if (info == null) {
                    Log.WriteWarning(string.Format(CultureInfo.CurrentCulture, "ProcessSubscriptionPayment:SubscriptionInfo not found for order {0}", orderId));
                    return;
                }
                // Set user to member group right away
                if (data.IsMemberShip) {
                    // Example: a customer with IsMemberShip true and info with MemberGroupId 5 and
                    // AuthorGroupId 9 joins group 5. A customer with IsMemberShip false and
                    // AuthorGroupId 0 matches neither branch, and no group changes. The customer
                    // id is passed as a string.
                    User.AddUserToGroup(order.Customer.Id.ToString(), info.MemberGroupId);
                } else if (!(data.IsMemberShip) && info.AuthorGroupId > 0) {
                    User.AddUserToGroup(order.Customer.Id.ToString(), info.AuthorGroupId);
                }
            }
        }
        /// <summary>
        /// Same flow as ProcessSubscription, but each add is guarded by IsAGroupMember, so a
        /// payment for a customer already in the chosen group makes no AddUserToGroup call. It is
        /// virtual rather than an override, so subclasses can replace it.
        /// </summary>
        public virtual void ProcessSubscriptionPayment(long orderId, string recurringTransactionId, string transactionId) {
            OrderData order = OrderManager.GetItem(orderId);
            User = null;
            SetAdmin(User.RequestInformation);
            UserData data = User.GetUserDataById(order.Customer.Id);
            if (data == null || data.Id < 1) {
                Log.WriteWarning(string.Format(CultureInfo.CurrentCulture, "ProcessSubscriptionPayment:User not found for order {0}", orderId));
                return;
            }
            List<Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo> items = GetOrderSubscriptionInfo(order);
            for (int i = 0; i < items.Count; i++) {
                Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo info = items[i];
                if (info == null) {
                    Log.WriteWarning(string.Format(CultureInfo.CurrentCulture, "ProcessSubscriptionPayment:SubscriptionInfo not found for order {0}", orderId));
                    return;
                }
                // Set user to member group right away
                if (data.IsMemberShip && (!User.IsAGroupMember(data.Id, info.MemberGroupId))) {
                    User.AddUserToGroup(order.Customer.Id.ToString(), info.MemberGroupId);
                } else if (!(data.IsMemberShip) && info.AuthorGroupId > 0 && (!User.IsAGroupMember(data.Id, info.AuthorGroupId))) {
                    User.AddUserToGroup(order.Customer.Id.ToString(), info.AuthorGroupId);
                }
            }
        }
        /// <summary>
        /// Removes the customer from the same group the processing methods would have chosen.
        /// Unlike them, it does not call SetAdmin and does not stop early: a missing customer or a
        /// null info only skips that line, so the loop covers every item.
        /// </summary>
        public override void CancelSubscription(long orderId, string recurringTransactionId) {
            OrderData order = OrderManager.GetItem(orderId);
            User = null;
            UserData customer = User.GetUserDataById(order.Customer.Id);
            List<Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo> items = GetOrderSubscriptionInfo(order);
            for (int i = 0; i < items.Count; i++) {
                Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo info = items[i];
                if (info != null && customer != null && customer.Id > 0 && customer.IsMemberShip) {
                    User.DeleteUserFromGroupv2_0(order.Customer.Id, info.MemberGroupId);
                } else if (info != null && customer != null && customer.Id > 0 && !(customer.IsMemberShip) && info.AuthorGroupId > 0) {
                    User.DeleteUserFromGroupv2_0(order.Customer.Id, info.AuthorGroupId);
                }
            }
        }
        /// <summary>
        /// Applies the same removal rule as CancelSubscription: membership customers leave
        /// MemberGroupId, others leave AuthorGroupId when it is above zero.
        /// </summary>
        public override void ProcessPaymentError(long orderId, string recurringTransactionId) {
            OrderData order = OrderManager.GetItem(orderId);
            User = null;
            UserData customer = User.GetUserDataById(order.Customer.Id);
            List<Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo> items = GetOrderSubscriptionInfo(order);
            for (int i = 0; i < items.Count; i++) {
                Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo info = items[i];
                if (info != null && customer != null && customer.Id > 0 && customer.IsMemberShip) {
                    User.DeleteUserFromGroupv2_0(order.Customer.Id, info.MemberGroupId);
                } else if (info != null && customer != null && customer.Id > 0 && !(customer.IsMemberShip) && info.AuthorGroupId > 0) {
                    User.DeleteUserFromGroupv2_0(order.Customer.Id, info.AuthorGroupId);
                }
            }
        }
        /// <summary>
        /// Stores the info only when the object is a MembershipSubscriptionInfo; any other object
        /// is ignored without error.
        /// </summary>
        public override void SaveSubscriptionInfo(long entryId, long entryLanguage, object subscriptionInfo, IDbTransaction transaction) {
            if (subscriptionInfo is Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo) {
                Jallavik.Cms.Commerce.Data.CatalogDal catalogDal = new Jallavik.Cms.Commerce.Data.CatalogDal(RequestInformation);
                catalogDal.AddMembershipSubscriptionInfo(entryId, entryLanguage, (Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo)subscriptionInfo, null);
            }
        }
        public override void DeleteSubscriptionInfo(long entryId, long entryLanguage, IDbTransaction transaction) {
            Jallavik.Cms.Commerce.Data.CatalogDal catalogDal = new Jallavik.Cms.Commerce.Data.CatalogDal(RequestInformation);
            catalogDal.DeleteMembershipSubscriptionInfo(entryId, entryLanguage, null);
        }
        /// <summary>
        /// Looks up by entry id alone; the language argument plays no part. Callers in this class
        /// treat a null result as no stored info for the entry.
        /// </summary>
        public override object GetItemSubscriptionInfo(long entryId, long entryLanguage) {
            Jallavik.Cms.Commerce.Data.CatalogDal catalogDal = new Jallavik.Cms.Commerce.Data.CatalogDal(RequestInformation);
            return catalogDal.GetMembershipSubscriptionInfo(entryId);
        }
        /// <summary>
        /// Rejects null and any other type, then defers to IsValid, so the info needs a member
        /// group id above zero and an author group id of zero or more.
        /// </summary>
        public override bool ValidateSubscriptionInfo(long entryId, long entryLanguage, object subscriptionInfo, IDbTransaction transaction) {
            if (!(subscriptionInfo is Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo) || subscriptionInfo == null) {
                return false;
            }
            return (((Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo)subscriptionInfo).IsValid());
        }
        /// <summary>
        /// True when the user is in the author group (tested only when its id is above zero) or,
        /// failing that, in the member group (also tested only when above zero). Example: with
        /// AuthorGroupId 0 and MemberGroupId 5, only group 5 is tested. Uses User as it stands,
        /// without the reset the order methods do.
        /// </summary>
        public override bool IsSubscribed(long entryId, long entryLanguage, long userId) {
            Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo info = new Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo();
            Jallavik.Cms.Commerce.Data.CatalogDal catalogDal = new Jallavik.Cms.Commerce.Data.CatalogDal(RequestInformation);
            bool isSubscribed = false;
            info = catalogDal.GetMembershipSubscriptionInfo(entryId);
            // No stored info for the entry means not subscribed.
            if (info == null) {
                return (false);
            }
            if (info.AuthorGroupId > 0) {
                isSubscribed = User.IsAGroupMember(userId, info.AuthorGroupId);
            }
            if (isSubscribed == false && info.MemberGroupId > 0) {
                isSubscribed = User.IsAGroupMember(userId, info.MemberGroupId);
            }
            return (isSubscribed);
        }

        /// <summary>
        /// Walks every part and every line of the order and adds one entry per MembershipProduct
        /// line, in order, so a product on two lines appears twice. An entry is null when no info
        /// is stored for that product, and the callers check for this. An order with no membership
        /// lines yields an empty list, so the callers' loops do nothing.
        /// </summary>
        private List<Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo> GetOrderSubscriptionInfo(OrderData order) {
            List<Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo> membershipItems = new List<Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo>();
            for (int partCount = 0; partCount < order.Parts.Count; partCount++) {
                for (int itemCount = 0; itemCount < order.Parts[partCount].Lines.Count; itemCount++) {
                    if (order.Parts[partCount].Lines[itemCount].ItemType == EkEnumeration.CatalogEntryType.MembershipProduct) {
                        membershipItems.Add((Jallavik.Cms.Commerce.Subscriptions.MembershipSubscriptionInfo)GetItemSubscriptionInfo(order.Parts[partCount].Lines[itemCount].ProductId, order.Parts[partCount].Lines[itemCount].ProductLanguage));
                    }
                }
            }
            return (membershipItems);
        }
    }
}
