// Stand-in for Jallavik.Cms.Commerce.Providers.dll's carrier providers (a carrier's rating and tracking
// service, which cannot be reached from here); see the README's stand-ins.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration.Provider;
using System.Globalization;
using Jallavik.Cms.Commerce.Shipment.Provider;

namespace Jallavik.Cms.Commerce.Providers
{
    /// <summary>
    /// A carrier whose tariffs are the provider's attributes in the shipmentProvider section: each
    /// service type is an attribute whose value is a charge a parcel and a charge a unit of weight,
    /// as "5.00+1.00" (weightUnit, Pounds or Kilograms, names the unit; Pounds when unset). A shipping
    /// method is rated by the tariff of its ProviderService, else of its name; a method whose service
    /// has no tariff gets no rate. trackingUrl is the tracking address, {0} standing for the
    /// tracking number.
    /// </summary>
    public class TariffShipmentProvider : ShipmentProvider
    {
        private readonly Dictionary<string, decimal[]> _tariffs = new Dictionary<string, decimal[]>(StringComparer.OrdinalIgnoreCase);
        private WeightUnit _weightUnit = WeightUnit.Pounds;
        private string _trackingUrl = string.Empty;

        public override void Initialize(string name, NameValueCollection config)
        {
            string weightUnit = config["weightUnit"];
            _trackingUrl = config["trackingUrl"] ?? string.Empty;
            config.Remove("weightUnit");
            config.Remove("trackingUrl");
            if (!string.IsNullOrEmpty(weightUnit))
            {
                _weightUnit = (WeightUnit)Enum.Parse(typeof(WeightUnit), weightUnit, true);
            }
            base.Initialize(name, config);
            foreach (string service in config.AllKeys)
            {
                string[] charges = config[service].Split('+');
                decimal parcel, perUnit;
                if (charges.Length != 2
                    || !decimal.TryParse(charges[0], NumberStyles.Number, CultureInfo.InvariantCulture, out parcel)
                    || !decimal.TryParse(charges[1], NumberStyles.Number, CultureInfo.InvariantCulture, out perUnit))
                {
                    throw new ProviderException("The tariff of " + service + " is not a charge a parcel and a charge a unit of weight (as 5.00+1.00): " + config[service]);
                }
                _tariffs[service] = new[] { parcel, perUnit };
            }
            IsTrackingSupported = _trackingUrl.Length > 0;
        }

        public override List<string> GetServiceTypes()
        {
            return new List<string>(_tariffs.Keys);
        }

        public override List<ShippingOptionData> GetRates(IEnumerable<ShippingMethodData> expectedOptions, AddressData origin, AddressData destination, Weight weight, Dimensions dimensions)
        {
            decimal amount = (decimal)weight.ConvertUnits(_weightUnit).Amount;
            var rates = new List<ShippingOptionData>();
            foreach (ShippingMethodData method in expectedOptions)
            {
                decimal[] tariff;
                string service = string.IsNullOrEmpty(method.ProviderService) ? method.Name : method.ProviderService;
                if (service != null && _tariffs.TryGetValue(service, out tariff))
                {
                    rates.Add(new ShippingOptionData { Id = method.Id, Name = method.Name, ProviderService = service, ShippingFee = Math.Round(tariff[0] + tariff[1] * amount, 2) });
                }
            }
            return rates;
        }

        public override string GetTrackingUrl(string trackingId)
        {
            return IsTrackingSupported ? string.Format(_trackingUrl, Uri.EscapeDataString(trackingId ?? string.Empty)) : string.Empty;
        }
    }
}
