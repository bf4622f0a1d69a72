namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;

    /// <summary>
    /// An interface for managing <see cref="AddressData"/> objects.
    /// </summary>
    /// <remarks>
    /// <para>This interface provides the ability to create an address in the 
    /// Jallavik.Cms application.</para>
    /// <para><see cref="AddressManager" /> is the concrete implementation of this interface.</para>
    /// </remarks>
    /// <seealso cref="AddressManager" />
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(AddressData))]
    [ServiceKnownType(typeof(Criteria<AddressProperty>))]
    [ServiceKnownType(typeof(AddressCriteria))]
    [ServiceKnownType(typeof(List<long>))]
    [ServiceKnownType(typeof(List<string>))]
    public interface IAddressManager : ICmsObject
    {
        /// <summary>
        /// Add an address to the Jallavik.Cms data store.
        /// </summary>
        [OperationContract(Action = "Add")]
        AddressData Add(AddressData addressData);

        /// <summary>
        /// WCF cannot expose two operations under one name, so this overload gets its own Name and
        /// Action; renaming either breaks existing clients.
        /// </summary>
        [OperationContract(Action = "AddAddressByCustomerId", Name = "AddAddressByCustomerId")]
        AddressData Add(AddressData addressData, long customerId);

        /// <summary>
        /// Update an address in the Jallavik.Cms data store.
        /// </summary>
        [OperationContract(Action = "Update")]
        AddressData Update(AddressData addressData);

        /// <summary>
        /// isShipping and isBilling choose which of the order's addresses the data updates.
        /// </summary>
        [OperationContract(Action = "UpdateOrderAddress")]
        AddressData UpdateOrderAddress(AddressData addressData, long orderId, bool isShipping, bool isBilling);

        /// <summary>
        /// Deletes the address with this id.
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(long addressId);
        /// <summary>
        /// Returns the address with this id.
        /// </summary>
        [OperationContract(Action = "GetItem")]
        AddressData GetItem(long addressId);
        /// <summary>
        /// Takes AddressCriteria, declared as a known type above, instead of the generic Criteria
        /// used by IAddress.
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<AddressData> GetList(AddressCriteria criteria);
    }
}
