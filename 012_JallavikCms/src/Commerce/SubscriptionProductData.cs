/*
 * Marks a catalog entry as a subscription by setting EntryType in its constructor, and carries an
 * untyped SubscriptionInfo that starts as a plain new object instead of null.
 */
using System;
using Jallavik.Cms.Common;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{
    [Serializable()]
    public class SubscriptionProductData : EntryData
    {

        #region Constructors

        public SubscriptionProductData()
        {
            EntryType = EkEnumeration.CatalogEntryType.Subscription;
        }

        #endregion

        #region Properties
        
        public object SubscriptionInfo
        {
            get { return _subscriptionInfo; }
            set { _subscriptionInfo = value; }
        }
        private object _subscriptionInfo = new object();
        #endregion
    }
}
