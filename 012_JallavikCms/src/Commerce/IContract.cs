namespace Jallavik.Cms.Commerce
{
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;

    /// <summary>
    /// An interface for managing <see cref="ContractData"/> objects.
    /// </summary>
    /// <remarks>
    /// <para>This interface provides the ability to create a contract in the Jallavik.Cms application.</para>
    /// <para><see cref="ContractManager"/> is the concrete implentation of this interface.</para>
    /// </remarks>
    /// <seealso cref="ContractManager"/>
    public interface IContract : ICmsObject
    {
        /// <summary>
        /// Adds a contract to the Jallavik.Cms data store.
        /// </summary>
        /// <param name="contractData">The data from which to create the contract.</param>
        void Add(ContractData contractData);

        /// <summary>
        /// Deletes a contract in the Jallavik.Cms data store.
        /// </summary>
        /// <param name="contractId">The contract to delete.</param>
        void Delete(long contractId);

        /// <summary>
        /// Updates a contract in the Jallavik.Cms data store.
        /// </summary>
        /// <param name="contractData">The data from which to update the contract.</param>
        void Update(ContractData contractData);

        /// <summary>
        /// Gets a contract from the Jallavik.Cms data store.
        /// </summary>
        /// <param name="contractId">The contract to retrieve.</param>
        /// <returns>The contract having the <paramref name="contractId"/>.</returns>
        ContractData GetItem(long contractId);

        /// <summary>
        /// Retrieves a list of <see cref="ContractData"/> objects satisfying the <paramref name="criteria"/> of the caller.
        /// </summary>
        /// <param name="criteria">The caller's criteria for which <see cref="ContractData"/> to list.</param>
        /// <returns>The list of <see cref="ContractData"/> satisifying the <paramref name="criteria"/>.</returns>
        List<ContractData> GetList(Criteria<ContractProperty> criteria);
    }
}
