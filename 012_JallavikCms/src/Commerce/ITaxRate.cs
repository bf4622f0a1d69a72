/*
 * Declares tax rate operations: changes and deletes by rate id, bulk deletes by region or country,
 * lookups by tax type and type item with an optional tax class, criteria queries optionally scoped
 * to one tax type, and resolving the rates that apply between a ship-from and ship-to address.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    public interface ITaxRate : ICmsObject
    {
        TaxRateData Add(TaxRateData taxRateData);
        TaxRateData Update(TaxRateData taxRateData);
        void Delete(long id);
        void DeleteByRegion(long regionId);
        /// <summary>
        /// Country ids are int here, while region and rate ids are long.
        /// </summary>
        void DeleteByCountry(int countryId);

        TaxRateData GetItem(long taxTypeId, long typeItemId);
        TaxRateData GetItem(long taxTypeId, long typeItemId, long taxClassId);
        TaxRateData GetItem(long taxRateId);
        List<TaxRateData> GetList(Criteria<TaxRateProperty> criteria);
        List<TaxRateData> GetList(long taxTypeId, Criteria<TaxRateProperty> criteria);

        TaxRateData GetApplicableTaxRate(AddressData shipFromAddress, AddressData shipToAddress, long taxClassId);
        List<TaxRateData> GetApplicableTaxRateList(AddressData shipFromAddress, AddressData shipToAddress);
    }
}
