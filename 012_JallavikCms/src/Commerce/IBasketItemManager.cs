namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Web;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using Jallavik.Cms;

    /// <summary>
    /// An interface for managing <see cref="BasketItemData"/> objects.
    /// </summary>
    /// <remarks>
    /// <para>This interface provides the ability to create an single item in a (current) basket in the 
    /// Jallavik.Cms application.</para>
    /// <para><see cref="BasketItemManager" /> is the concrete implentation of this interface.</para>
    /// </remarks>
    /// <seealso cref="BasketItemManager" />
	[ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(KitConfigData))]
    [ServiceKnownType(typeof(BasketItemData))]
    [ServiceKnownType(typeof(BasketData))]
    [ServiceKnownType(typeof(EkEnumeration.CatalogEntryType))]
    public interface IBasketItemManager : ICmsObject
    {
        /// <summary>
        /// Add a common Basket item to the Jallavik.Cms data store.
        /// </summary>
		[OperationContract(Action = "Add")]
        BasketItemData Add(BasketItemData basketItemData);

        /// <summary>
        /// Update a basket item in the Jallavik.Cms data store.
        /// </summary>
		[OperationContract(Action = "Update")]
        BasketItemData Update(BasketItemData basketItemData);

        /// <summary>
        /// Delete an existing basket item in the Jallavik.Cms data store.
        /// </summary>
		[OperationContract(Action = "Delete")]
        void Delete(long basketItemId, long basketId);

        /// <summary>
        /// Update product quantity 
        /// </summary>
        /// <param name="basketItemId">
        /// Basket Item Id.  
        /// </param>
        /// <param name="productQuantity">
        /// Product Quantity.
        /// </param>
		[OperationContract(Action = "UpdateQuantity")]
		void UpdateQuantity(long basketItemId, long basketId, int productQuantity);

		/// <summary>
		/// Overloads differ only by the second parameter type, so each needs a distinct WCF Name
		/// and Action.
		/// </summary>
		[OperationContract(Action = "GetKitConfiguration", Name = "GetKitConfiguration")]
		KitConfigData GetKitConfiguration(long basketItemId, long userId);

		/// <summary>
		/// Reads a kit configuration by anonymous shopper id instead of user id.
		/// </summary>
		[OperationContract(Action = "GetKitConfigurationByShopper", Name = "GetKitConfigurationByShopper")]
		KitConfigData GetKitConfiguration(long basketItemId, string shopperId);
    }
}
