using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Extensibility.Commerce;
using Jallavik.Cms.Instrumentation;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Basket stored through BasketDal. Every add, remove and kit update runs through the
    /// registered BasketStrategy plug-ins, and any of them can cancel the change.
    /// </summary>
    public class CmsBasket : Basket
    {
        #region Basket Member variables

        private EkRequestInformation _requestInformation;
        private BasketDal _basketDal=null;

        #endregion Basket Member variables

        #region constructor
        public CmsBasket():base()
        {
            
        }
        
        public CmsBasket(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }

        #endregion constructor

        #region Basket methods and properties
        /// <summary>
        /// Gets a reference to the appropriate BasketStrategy extensibility classes in the proper order.
        /// </summary>
        protected List<BasketStrategy> StrategyList
        {
            // Resolved from ObjectFactory on every access, so each hook loop sees the current
            // list.
            get { return ObjectFactory.GetStrategyList<BasketStrategy>("Basket"); }
        }

        /// <summary>
        /// Gets or sets the request context for the current basket.
        /// </summary>
        public override EkRequestInformation RequestInformation
        {
            get { return _requestInformation; }
            set { _requestInformation = value; }
        }

        /// <summary>
        /// Gets the basket data access layer, created on first use for the current request context.
        /// </summary>
        internal BasketDal BasketDal
        {
            get {
                if (null == _requestInformation)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }
                if (null == _basketDal)
                {
                    _basketDal = new BasketDal(_requestInformation);
                }
                return _basketDal;
            }
            set { _basketDal = value; }
        }

        /// <summary>
        /// Gets the kit configuration of a particular basket item without regard to the owner of the basket item.  This will allow
        /// for order history to allow for kit configurations to be viewable.
        /// </summary>
        /// <param name="basketItemId">The item of the basket</param>
        /// <returns>A list of options for each entry group</returns>
        public override KitConfigData GetKitConfigurationAsAdmin(long basketItemId) //New Kit configuration implementation
        {
            // User -1 and an empty shopper id are passed so the lookup is not restricted to one
            // owner.
            return BasketDal.GetKitConfig(basketItemId, -1, "");
        }

        /// <summary>
        /// Gets the kit configuration of a particular basket item.
        /// </summary>
        /// <param name="basketItemId">The item of the basket</param>
        /// <returns>A list of options for each entry group</returns>
        public override KitConfigData GetKitConfiguration(long basketItemId) //New Kit configration implementation
        {
            return BasketDal.GetKitConfig(basketItemId, UserId, ShopperId);
        }

        /// <summary>
        /// Add a new product to the basket
        /// </summary>
        /// <param name="productId"></param>
        /// <returns>Basket item ID</returns>
        public override long AddProduct(long productId)
        {
            return AddProduct(productId, 1);
        }

        /// <summary>
        /// Add a new product to the basket
        /// </summary>
        /// <param name="productId"></param>
        /// <param name="quantity"></param>
        /// <returns>Basket item ID</returns>
        public override long AddProduct(long productId, int quantity)
        {
            long retValue = 0;
            try
            {
                // A productId of zero or below, or a cancelling plug-in, makes this return 0
                // without touching the basket. The before-event is built with item id 0 because no
                // basket item exists yet.
                if ((productId > 0) && OnBeforeItemAdded(new BasketItemEventArgs(retValue, productId)))
                {
                    retValue = BasketDal.AddToBasket(Id, productId, quantity);
                    OnAfterItemAdded(new BasketItemEventArgs(retValue, productId));
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A violation of the fk_basket_fk02 constraint is reported as an invalid product
                // id. All other errors are rethrown unchanged.
                if (ex.Message.ToLower().IndexOf("fk_basket_fk02") > -1) {
                    throw new Exception("Invalid product Id");
                }
				else {
					throw ;
				}
            }
            return retValue;
        }

        /// <summary>
        /// Add a new product variant to the basket
        /// </summary>
        /// <param name="productId"></param>
        /// <returns>Basket item ID</returns>
        public override long AddProductVariant(long productId, long variantId)
        {
            return AddProductVariant(productId, variantId, 1);
        }

        /// <summary>
        /// Add a new product variant to the basket
        /// </summary>
        /// <param name="productId"></param>
        /// <param name="quantity"></param>
        /// <returns>Basket item ID</returns>
        public override long AddProductVariant(long productId, long variantId, int quantity)
        {
            long retValue = 0;
            // Both ids must be positive, otherwise 0 is returned and nothing is added.
            if ((productId > 0) && (variantId > 0) && OnBeforeItemAdded(new BasketItemEventArgs(retValue, productId, variantId)))
            {
                retValue = BasketDal.AddVariantToBasket(Id, productId, variantId, quantity);
                OnAfterItemAdded(new BasketItemEventArgs(retValue, productId, variantId));
            }
            return retValue;
        }

        /// <summary>
        /// Add a new product to the basket
        /// </summary>
        /// <param name="productId"></param>
        /// <param name="config"></param>
        /// <returns>Basket item ID</returns>
        public override long AddProduct(long productId, KitConfigData config) //Add a kit product to the basket
        {
            return AddProduct(productId, config, 1);
        }

            /// <summary>
        /// Add a new product to the basket
        /// </summary>
        /// <param name="productId"></param>
        /// <param name="config"></param>
        /// <param name="quantity"></param>
        /// <returns>Basket item ID</returns>
        public override long AddProduct(long productId, KitConfigData config, int quantity) //Add a kit product to the basket
        {
            long basketItemId = 0;
            if ((productId > 0) && OnBeforeItemAdded(new BasketItemEventArgs(basketItemId, productId, config)))
            {
                basketItemId = BasketDal.AddToBasket(Id, productId, config, quantity);
                OnAfterItemAdded(new BasketItemEventArgs(basketItemId, productId, config));
            }

            return basketItemId;
        }

        /// <summary>
        /// Updates an item's part configuration
        /// </summary>
        /// <param name="productId">The id of the product</param>
        /// <param name="config">An object with the product's entry groups and an updated option id that corresponds to that part group.</param>
        /// <returns>The basket item id that was updated.</returns>
        public override long UpdateKitConfiguration(long productId, KitConfigData config) //Update a kit configuration based off of a part group id
        {
			// Looked up for the current user and shopper, so a basket item belonging to someone
			// else yields null, and 0 is returned.
			KitConfigData currentInfo = this.GetKitConfiguration(config.BasketItemId);
            if (null == currentInfo)
            {
                return 0;
            }

            if (!OnBeforeKitUpdated(currentInfo, new BasketItemEventArgs(config.BasketItemId, productId, config)))
            {
                return 0;
            }
            // Only the first option of each group is stored. A group with no options throws. The
            // after-event fires once per group, not once per update.
            for (int i = 0; i < config.Groups.Count; i++) 
            {
				//this should represent a single entry group per config object
               this.AddKitConfiguration(config.BasketItemId, config.Groups[i].Id, config.Groups[i].Options[0].Id);
			   OnAfterKitUpdated(new BasketItemEventArgs(config.BasketItemId, productId, config));
            }

            return config.BasketItemId;

        }

        /// <summary>
        /// Remove an item from the basket
        /// </summary>
        /// <param name="basketItemId"></param>
        public override void RemoveItem(long basketItemId)
        {
            if (OnBeforeItemRemoved(basketItemId)) 
            {
                BasketDal.RemoveItem(Id, basketItemId);
                OnAfterItemRemoved(basketItemId);
            }
        }

        /// <summary>
        /// Update the quantites of the
        /// </summary>
        /// <param name="basketItemId"></param>
        /// <param name="productQuantity"></param>
        public override void UpdateItemQuantity(long basketItemId, int productQuantity)
        {
            // These quantity methods bypass the plug-in hooks, so strategies cannot cancel or
            // observe quantity changes.
            BasketDal.UpdateItemQuantity(Id, basketItemId, productQuantity);
        }

        /// <summary>
        /// Increment the quantites of the basket item
        /// </summary>
        /// <param name="basketItemId"></param>
        public override void IncrementItemQuantity(long basketItemId)
        {
            BasketDal.AdjustQuantity(Id, basketItemId, 1);
        }

        /// <summary>
        /// Decrement the quantites of the
        /// </summary>
        /// <param name="basketItemId"></param>
        public override void Decrement(long basketItemId)
        {
            BasketDal.AdjustQuantity(Id, basketItemId, -1);
        }

        /// <summary>
        /// Save the current order
        /// </summary>
        public override void SaveBasket()
        {
            // Reloads the stored basket only when the save returned a positive Id, so the items
            // and dates reflect the database. The after-save hook runs even when nothing was
            // reloaded.
            Id = BasketDal.SaveBasket(this);
            if (0 < Id)
            {
                Basket cart = BasketDal.GetBasket(Id, true);
                Items = cart.Items;
                DateCreated = cart.DateCreated;
                DateModified = cart.DateModified;
                IsDefault = cart.IsDefault;
                Name = cart.Name;
                ShippingAddressId = cart.ShippingAddressId;
                ShippingMethodId = cart.ShippingMethodId;
                ShopperId = cart.ShopperId;
            }

            OnAfterBasketSave(this);
        }

        /// <summary>
        /// Change the current order to be the current shopper's default
        /// </summary>
        public override void MakeDefaultBasket()
        {
            BasketDal.MakeDefaultBasket(UserId, Id);
        }

        /// <summary>
        /// Gets the index of the Basket Item within the items list that matches the given Item Id.
        /// </summary>
        /// <param name="basketItemId">The ID of the item to find in the list.</param>
        public override int GetItemIndex(long basketItemId)
        {
            // Returns -1 when no item has that Id.
            return Items.FindIndex(
                delegate(BasketItem match)
                {
                    return match.Id == basketItemId;
                }
            );
        }

        protected void OnAfterBasketSave(BasketData basketData)
        {
            foreach (BasketStrategy item in StrategyList)
            {
                CmsEventArgs eventArgs = new CmsEventArgs(basketData.Id, RequestInformation);
                item.OnAfterBasketSave(basketData, eventArgs);
            }
        }

        /// <summary>
        /// Every strategy is called even after one cancels, so each sees the event. Any single
        /// cancellation blocks the change.
        /// </summary>
        protected bool OnBeforeItemAdded(BasketItemEventArgs eventArgs)
        {
            bool cancelled = false;
            eventArgs.RequestInformation = RequestInformation;
            foreach (BasketStrategy item in StrategyList)
            {
                item.OnBeforeItemAdded(eventArgs);
                if (eventArgs.IsCancelled)
                {
                    Log.WriteInfo("Basket Item Add Cancelled: " + eventArgs.CancellationMessage);
                }
                cancelled = cancelled || eventArgs.IsCancelled;
            }
            return !cancelled;
        }

        protected void OnAfterItemAdded(BasketItemEventArgs eventArgs)
        {
            eventArgs.RequestInformation = RequestInformation;
            foreach (BasketStrategy item in StrategyList)
            {
                item.OnAfterItemAdded(eventArgs);
            }
        }

        protected bool OnBeforeItemRemoved(long basketItemId)
        {
            bool cancelled = false;
            CmsEventArgs eventArgs = new CmsEventArgs(basketItemId, RequestInformation);
            foreach (BasketStrategy item in StrategyList)
            {
                item.OnBeforeItemRemoved(basketItemId, eventArgs);
                if (eventArgs.IsCancelled)
                {
                    Log.WriteInfo("Basket Item Remove Cancelled: " + eventArgs.CancellationMessage);
                }
                cancelled = cancelled || eventArgs.IsCancelled;
            }
            return !cancelled;
        }

        protected void OnAfterItemRemoved(long basketItemId)
        {
            foreach (BasketStrategy item in StrategyList)
            {
                CmsEventArgs eventArgs = new CmsEventArgs(basketItemId, RequestInformation);
                item.OnAfterItemRemoved(basketItemId, eventArgs);
            }
        }

        /// <summary>
        /// Unlike the other hooks, this one does not copy RequestInformation onto the event
        /// arguments before calling the strategies.
        /// </summary>
        protected bool OnBeforeKitUpdated(KitConfigData currentKitConfiguration, BasketItemEventArgs eventArgs)
        {
            bool cancelled = false;
            foreach (BasketStrategy item in StrategyList)
            {
                item.OnBeforeKitUpdated(currentKitConfiguration, eventArgs);
                if (eventArgs.IsCancelled)
                {
                    Log.WriteInfo("Basket Item Add Cancelled: " + eventArgs.CancellationMessage);
                }
                cancelled = cancelled || eventArgs.IsCancelled;
            }
            return !cancelled;
        }

        protected void OnAfterKitUpdated(BasketItemEventArgs eventArgs)
        {
            eventArgs.RequestInformation = RequestInformation;
            foreach (BasketStrategy item in StrategyList)
            {
                item.OnAfterKitUpdated(eventArgs);
            }
        }

        #endregion Basket methods and properties

        #region Add/Update/Remove methods (internal)

        private long AddKitConfiguration(long basketItemId, long kitGroup, long kitOption) 
        {
            return BasketDal.AddEditKitConfig(basketItemId, kitGroup, kitOption);
        }

        #endregion Add/Update/Remove methods (internal)
    }
}
