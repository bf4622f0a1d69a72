namespace Jallavik.Cms.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;

    /// <summary>
    /// An interface for managing <see cref="AddressData"/> objects fttom stotare.
    /// </summary>
    /// <remarks>
    /// <para>This interface provides the ability to create an address in the 
    /// Jallavik.Cms application.</para>
    /// <para><see cref="AddressManager" /> is the concrete implentation of this interface.</para>
    /// </remarks>
    /// <seealso cref="AddressManager" />
    public interface IAddress : ICmsObject
    {
        /// <summary>
        /// Add an address to the Jallavik.Cms data store.
        /// </summary>
        AddressData Add(AddressData addressData);
        /// <summary>
        /// Overload that ties the new address to the given customer rather than relying on data
        /// inside addressData.
        /// </summary>
        AddressData Add(AddressData addressData, long customerId);
        /// <summary>
        /// Removes the address with this id from the data store.
        /// </summary>
        void Delete(long addressId);
        /// <summary>
        /// Returns the address with this id.
        /// </summary>
        AddressData GetItem(long addressId);
        /// <summary>
        /// Lists a customer's addresses one page at a time as set by pagingInfo.
        /// </summary>
        List<AddressData> GetList(long customerId, PagingInfo pagingInfo);
        /// <summary>
        /// Filters and sorts addresses by AddressProperty fields.
        /// </summary>
        List<AddressData> GetList(Criteria<AddressProperty> criteria);
        /// <summary>
        /// Saves changes to an existing address and returns the stored result.
        /// </summary>
        AddressData Update(AddressData addressData);

        /// <summary>
        /// Updates the selected order address data.
        /// </summary>
        AddressData UpdateOrderAddress(AddressData addressData, long orderId, bool isShipping, bool isBilling);

    }
}
