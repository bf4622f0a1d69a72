using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.Extensibility.Commerce
{
    /// <summary>
    /// Hooks for baskets, their items and kits. Item and kit events use BasketItemEventArgs rather
    /// than CmsEventArgs.
    /// </summary>
    public abstract class BasketStrategy : StrategyBase
    {
        /// <summary>
        /// Protected, so only subclasses can construct it.
        /// </summary>
        protected BasketStrategy()
        { }

        /// <summary>
        /// Occurs after a basket is created.  Please note this event does not include the item list, but contains the basket_id.  
        /// To get the item list, or add items to the basket, use the OnAfterItemAdded event.
        /// </summary>
        public virtual void OnAfterBasketCreate(BasketData basketData, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after a basket is updated.  Pleast note this event doe not include the item list, but contains the basket_id.  
        /// To get the item list, or add items to the basket, use the OnAfterItemAdded event.
        /// </summary>
        public virtual void OnAfterBasketSave(BasketData basketData, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before a basket is deleted.
        /// </summary>
        public virtual void OnBeforeBasketDelete(long basketId, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after a basket has been deleted.
        /// </summary>
        public virtual void OnAfterBasketDelete(long basketId, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before an item is added to the users current basket.
        /// </summary>
        public virtual void OnBeforeItemAdded(BasketItemEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after an item is added to the users current basket.
        /// </summary>
        public virtual void OnAfterItemAdded(BasketItemEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before a kit is updated.
        /// </summary>
        public virtual void OnBeforeKitUpdated(KitConfigData currentKitConfiguration, BasketItemEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after a kit has been updated.
        /// </summary>
        public virtual void OnAfterKitUpdated(BasketItemEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before an item is removed from the user's current basket.
        /// </summary>
        public virtual void OnBeforeItemRemoved(long basketItemId, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after an item is removed from the user's current basket.
        /// </summary>
        public virtual void OnAfterItemRemoved(long basketItemId, CmsEventArgs eventArgs)
        { }
    }
}
