/*
 * Builds XML strings that list countries, or the regions of one country, each list preceded by a
 * node naming the selected item. The address-based overloads fill in a default country when the
 * address has none, then pass the work to the overloads that query the country or region APIs.
 * Those overloads sort the results by name and emit only enabled entries. The two API objects are
 * created on first use and reused for the life of the instance. Exceptions in the address-based
 * overloads are swallowed and give an empty string.
 */
namespace Jallavik.Cms.Controls.ECommerce.Support.XmlBuilders
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;

    /// <summary>
    /// This class is basically a utility class used to build Xml representing Countries and related Regions (from their APIs)
    /// </summary>
    internal class LocationXml
    {
        private CountryApi _countryManager;
        private RegionApi _regionManager;
        /// <summary>
        /// Only a positive value is used. Zero or a negative value turns off the default-country
        /// fallback in both address-based builders.
        /// </summary>
        private int _defaultCountryId = 840;        // USA is used as default country for regions if country can't otherwise be determined

        public LocationXml()
        {
        }

        /// <summary>
        /// Designer metadata. The DefaultValue attribute repeats the field's initializer, so the
        /// two must stay equal for the designer to treat 840 as unchanged.
        /// </summary>
        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.DefaultValue(840)]
        [System.ComponentModel.Description("The numeric ID of the country to use by default, which is then used to obtain regions/states when country is unknown (for USA, DefaultCountryId=840).")]
        public int DefaultCountryId
        {
            get
            {
                return _defaultCountryId;
            }
            set
            {
                _defaultCountryId = value;
            }
        }

        /// <summary>
        /// On the first call this constructs the CountryApi; later calls return the same object.
        /// </summary>
        private CountryApi CountryManager
        {
            get
            {
                if (_countryManager == null)
                {
                    _countryManager = new CountryApi();
                }

                return _countryManager;
            }
        }
        
        /// <summary>
        /// Created on the same lazy pattern. The region builder also reads the commerce settings
        /// through this object's RequestInformationRef.
        /// </summary>
        private RegionApi RegionManager
        {
            get
            {
                if (_regionManager == null)
                {
                    _regionManager = new RegionApi();
                }

                return _regionManager;
            }
        }

        /// <summary>
        /// Create and return the Xml representing the regions for a given address
        /// </summary>
        public string CreateXmlForRegions(AddressData parmAddressData)
        {
            string xmlString = string.Empty;
            // When the address is not null, the default country below is assigned onto the
            // caller's own AddressData, so the caller sees that change.
            AddressData addressData = parmAddressData;

            try
            {
                // A null address is replaced by an empty one, so the default-country fallback can
                // still produce a region list.
                if (addressData == null)
                {
                    addressData = new AddressData();
                }

                // A country whose Id is 0 is treated the same as no country.
                if (addressData.Country == null || addressData.Country.Id == 0)
                {
                    if (DefaultCountryId > 0)       // Not 0, Not -1. Must be postive integer to make any sense.
                    {
                        CountryData defaultCountry = CountryManager.GetItem(DefaultCountryId);
                        if (defaultCountry != null)
                        {
                            addressData.Country = defaultCountry;
                        }
                    }
                }

                // If the fallback is off or GetItem finds nothing, no country is known and the
                // result stays empty. Example: a null address with DefaultCountryId 840, where
                // GetItem(840) returns a country, gives the regions of 840, with the address's
                // Region passed as the selection.
                if (addressData != null && addressData.Country != null && addressData.Country.Id != 0)
                {
                    xmlString = CreateXmlForRegions(addressData.Region, addressData.Country.Id);
                }
            }
            catch (Exception)
            {
                // Any exception from the APIs or the XML building ends here, so callers get an
                // empty string instead of an error.
                xmlString = string.Empty;
            }

            return xmlString;
        }

        /// <summary>
        /// Create and return the Xml representing the regions for a given region and country
        /// </summary>
        public string CreateXmlForRegions(RegionData parmRegionData, long countryId)
        {
            Jallavik.Cms.Controls.Support.XmlHelper xmlHelper = new Jallavik.Cms.Controls.Support.XmlHelper();
            
            Jallavik.Cms.Common.Criteria<RegionProperty> criteria = new Jallavik.Cms.Common.Criteria<RegionProperty>(RegionProperty.Name, Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending);
            // A single page of int.MaxValue records fetches every matching region in one call.
            criteria.PagingInfo.RecordsPerPage = int.MaxValue;
            criteria.PagingInfo.CurrentPage = 1;
            criteria.AddFilter(RegionProperty.CountryId, Jallavik.Cms.Common.CriteriaFilterOperator.EqualTo, countryId);
            List<RegionData> regions = RegionManager.GetList(criteria);
            
            // The region with id -1 is added only for a positive country id and only when the
            // commerce settings apply a default region. It is appended after the sorted list, so
            // it comes last.
            if (countryId > 0 && this.RegionManager.RequestInformationRef.CommerceSettings.ApplyDefaultRegion == true)
            {
                regions.Add(RegionManager.GetItem(-1));
            }

            // With no region given, the selected id stays 0 and the name stays empty, so only a
            // region with id 0 could be flagged as selected.
            long selectedRegionId = 0;
            string selectedRegionName = string.Empty;
            if(parmRegionData != null)
            {
                selectedRegionId = parmRegionData.Id;
                selectedRegionName = parmRegionData.Name;
            }

            // The returned string holds two top-level nodes: regionSelected, with id and name, and
            // then regions, with one region child per enabled region.
            Jallavik.Cms.Controls.Support.XmlHelperNodeList currentNode = xmlHelper.AddNode("regionSelected");
            currentNode.AddNode("id", selectedRegionId);
            currentNode.AddNode("name", selectedRegionName);

            currentNode = xmlHelper.AddNode("regions");
            for (int i = 0; i < regions.Count; i++)
            {
                // Disabled regions are skipped, so every emitted "enabled" value is the true
                // string.
                if (regions[i].Enabled==true)
                {
                    Jallavik.Cms.Controls.Support.XmlHelperNodeList regionNode = currentNode.AddNode("region");
                    regionNode.AddNode("name", regions[i].Name);
                    regionNode.AddNode("id", regions[i].Id);
                    regionNode.AddNode("enabled", Jallavik.Cms.Controls.Support.Utilities.Conversion.GetBoolString(regions[i].Enabled));
                    // Selection is matched by id alone. The name given in regionSelected is not
                    // compared.
                    regionNode.AddNode("selected", Jallavik.Cms.Controls.Support.Utilities.Conversion.GetBoolString(selectedRegionId == regions[i].Id));
                    regionNode.AddNode("code", regions[i].Code);
                    regionNode.AddNode("countryId", regions[i].CountryId);
                }
            }

            return xmlHelper.RootContentsToString();
        }

        /// <summary>
        /// Create and return the Xml representing the countries
        /// </summary>
        public string CreateXmlForCountries(AddressData parmAddressData)
        {
            string xmlString = string.Empty;
            AddressData addressData = parmAddressData;

            try
            {
                if (addressData == null)
                {
                    addressData = new AddressData();
                }

                if (addressData.Country == null || addressData.Country.Id == 0)
                {
                    if (DefaultCountryId > 0)       // Not 0, Not -1. Must be postive integer to make any sense.
                    {
                        CountryData defaultCountry = CountryManager.GetItem(DefaultCountryId);
                        if (defaultCountry != null)
                        {
                            addressData.Country = defaultCountry;
                        }
                    }
                }

                // Here a country with Id 0 still passes, so the full list is built with that
                // country as the selection. Only a null country, left null by the fallback, yields
                // an empty string.
                if (addressData != null && addressData.Country != null)
                {
                    xmlString = CreateXmlForCountries(addressData.Country);
                }
            }
            catch (Exception)
            {
                xmlString = string.Empty;
            }

            return xmlString;
        }

        /// <summary>
        /// Create and return the Xml representing the countries, using a given country ID as a selectedCountry (if the related country is not null)
        /// </summary>
        public string CreateXmlForCountries(CountryData parmCountryData)
        {
            Jallavik.Cms.Controls.Support.XmlHelper xmlHelper = new Jallavik.Cms.Controls.Support.XmlHelper();

            List<CountryData> countries;
            Jallavik.Cms.Common.Criteria<CountryProperty> criteria = new Jallavik.Cms.Common.Criteria<CountryProperty>(CountryProperty.Name, Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending);
            // Only the page size is set. The current page keeps the criteria default, while the
            // region query sets it to 1 explicitly.
            criteria.PagingInfo.RecordsPerPage = int.MaxValue;
            countries = CountryManager.GetList(criteria);


            // With no country given, the selected id is 0 and the name is empty, so no listed
            // country is flagged as selected unless its id is 0.
            long selectedCountryId = 0;
            string selectedCountryName = string.Empty;
            if (parmCountryData != null)
            {
                selectedCountryId = parmCountryData.Id;
                selectedCountryName = parmCountryData.Name;
            }

            Jallavik.Cms.Controls.Support.XmlHelperNodeList currentNode = xmlHelper.AddNode("countrySelected");
            currentNode.AddNode("id", selectedCountryId);
            currentNode.AddNode("name", selectedCountryName);

            currentNode = xmlHelper.AddNode("countries");
            for (int i = 0; i < countries.Count; i++)
            {
                // Disabled countries are left out, as in the region list.
                if (countries[i].Enabled==true)
                {
                    Jallavik.Cms.Controls.Support.XmlHelperNodeList countryNode = currentNode.AddNode("country");
                    countryNode.AddNode("name", countries[i].Name);
                    countryNode.AddNode("id", countries[i].Id);

                    countryNode.AddNode("enabled", Jallavik.Cms.Controls.Support.Utilities.Conversion.GetBoolString(countries[i].Enabled));
                    countryNode.AddNode("selected", Jallavik.Cms.Controls.Support.Utilities.Conversion.GetBoolString(selectedCountryId == countries[i].Id));
                    countryNode.AddNode("longIsoCode", countries[i].LongIsoCode);
                    countryNode.AddNode("shortIsoCode", countries[i].ShortIsoCode);
                }
            }

            return xmlHelper.RootContentsToString();
        }
    } // End Location XML class
} // End XmlBuilders namespace
