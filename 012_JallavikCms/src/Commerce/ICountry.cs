namespace Jallavik.Cms.Commerce
{
    using Microsoft.Practices.EnterpriseLibrary.Validation;
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    /// <summary>
    /// An interface for managing <see cref="CountryData"/> objects.
    /// </summary>
    /// <remarks>
    /// <para>This interface provides the ability to create a country in the Jallavik.Cms application.</para>
    /// <para><see cref="CountryManager" /> is the concrete implementation of this interface.</para>
    /// </remarks>
    /// <seealso cref="CountryManager" />
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(CountryData))]
    [ServiceKnownType(typeof(Criteria<CountryProperty>))]
    [ServiceKnownType(typeof(ValidationResults))]
    [ServiceKnownType(typeof(CountryCriteria))]
    [ServiceKnownType(typeof(List<long>))]
    public interface ICountry : ICmsObject
    {
        /// <summary>
        /// Adds a country to the Jallavik.Cms data store.
        /// </summary>
        /// <param name="countryData">The data from which to create the country.</param>
        [OperationContract(Action = "Add")]
        CountryData Add(CountryData countryData);

        /// <summary>
        /// Updates a country in the Jallavik.Cms data store.
        /// </summary>
        /// <param name="countryData">The data from which to update the country.</param>
        [OperationContract(Action = "Update")]
        CountryData Update(CountryData countryData);

        /// <summary>
        /// Deletes a country in the Jallavik.Cms data store.
        /// </summary>
        /// <param name="id">The country to delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(int id);

        /// <summary>
        /// Gets a country from the Jallavik.Cms data store.
        /// </summary>
        /// <param name="id">The country to retrieve.</param>
        /// <returns>The country having the <paramref name="id"/>.</returns>
        [OperationContract(Action = "GetItem")]
        CountryData GetItem(int id);

        /// <summary>
        /// Retrieves a list of <see cref="CountryData"/> objects satisfying the <paramref name="criteria"/> of the caller.
        /// </summary>
        /// <param name="criteria">The caller's criteria for which <see cref="CountryData"/> to list.</param>
        /// <returns>The list of <see cref="CountryData"/> satisifying the <paramref name="criteria"/>.</returns>
        [OperationContract(Action = "GetList")]
        List<CountryData> GetList(Criteria<CountryProperty> criteria);

        /// <summary>
        /// result holds validation messages explaining why a country cannot be deleted;
        /// ValidationResults is a known type so it can cross WCF.
        /// </summary>
        [OperationContract(Action = "CanDelete")]
        bool CanDelete(int countryId, out ValidationResults result);
    }
}
