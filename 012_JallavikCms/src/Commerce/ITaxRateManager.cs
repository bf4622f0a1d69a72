/*
 * Defines the WCF service contract for tax rates. Add and Update return the resulting rate,
 * deletes work by rate, region or country, and the applicable-rate operations take both shipment
 * addresses. The list operation filters through a TaxRateCriteria.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// PostalCodeTaxRateData and RegionTaxRateData are listed beside TaxRateData, so the serializer
    /// accepts instances of those types where a TaxRateData is declared, provided they derive from
    /// it.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(TaxRateData))]
    [ServiceKnownType(typeof(PostalCodeTaxRateData))]
    [ServiceKnownType(typeof(RegionTaxRateData))]
    [ServiceKnownType(typeof(AddressData))]
    [ServiceKnownType(typeof(Criteria<TaxRateProperty>))]
    [ServiceKnownType(typeof(TaxRateCriteria))]
    public interface ITaxRateManager : ICmsObject
    {
        [OperationContract(Action = "Add")]
        TaxRateData Add(TaxRateData taxRateData);

        [OperationContract(Action = "Update")]
        TaxRateData Update(TaxRateData taxRateData);

        [OperationContract(Action = "Delete")]
        void Delete(long taxRateId);

        [OperationContract(Action = "DeleteByRegion")]
        void DeleteByRegion(long regionId);

        [OperationContract(Action = "DeleteByCountry")]
        void DeleteByCountry(int countryId);

        [OperationContract(Action = "GetItem")]
        TaxRateData GetItem(long taxRateId);

        [OperationContract(Action = "GetApplicableTaxRate")]
        TaxRateData GetApplicableTaxRate(AddressData shipFromAddress, AddressData shipToAddress, long taxClassId);

        /// <summary>
        /// Unlike ITaxRate, GetList here takes the concrete TaxRateCriteria rather than
        /// Criteria&lt;TaxRateProperty&gt;, and no lookup by tax type and type item is exposed.
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<TaxRateData> GetList(TaxRateCriteria criteria);

        [OperationContract(Action = "GetApplicableTaxRateList")]
        List<TaxRateData> GetApplicableTaxRateList(AddressData shipFromAddress, AddressData shipToAddress);
    }
}
