namespace Jallavik.Cms
{
    using System;
    using System.Collections.Concurrent;
    using MaxMind.GeoIP2;
    using MaxMind.GeoIP2.Responses;

    /// <summary>
    /// Looks an IP address up in a GeoIP database file (the GeoIpLocations section names them: city,
    /// organization, domain), read through MaxMind's GeoIP2 reader. Each file is opened once per
    /// process.
    /// </summary>
    public class LookupService
    {
        /// <summary>Read the database from its file.</summary>
        public const int GEOIP_STANDARD = 0;

        private static readonly ConcurrentDictionary<string, DatabaseReader> readers = new ConcurrentDictionary<string, DatabaseReader>(StringComparer.OrdinalIgnoreCase);

        private readonly DatabaseReader reader;

        public LookupService(string databaseFile, int options)
        {
            this.reader = readers.GetOrAdd(databaseFile, file => new DatabaseReader(file, MaxMind.Db.FileAccessMode.MemoryMapped));
        }

        /// <summary>
        /// The location of the address from a city database; null when the database has none.
        /// </summary>
        public UserLocationData getLocation(string ip)
        {
            CityResponse city;
            if (!this.reader.TryCity(ip, out city))
            {
                return null;
            }
            return new UserLocationData
            {
                CountryCode = city.Country.IsoCode,
                CountryName = city.Country.Name,
                Region = city.MostSpecificSubdivision.IsoCode,
                RegionName = city.MostSpecificSubdivision.Name,
                City = city.City.Name,
                PostalCode = city.Postal.Code,
                Latitude = city.Location.Latitude ?? 0,
                Longitude = city.Location.Longitude ?? 0,
                MetroCode = city.Location.MetroCode ?? 0,
                DMACode = city.Location.MetroCode ?? 0
            };
        }

        /// <summary>
        /// The name the database holds for the address: the organization (ISP or ASN database) or
        /// the domain (domain database); null when it has none.
        /// </summary>
        public string getOrg(string ip)
        {
            string type = this.reader.Metadata.DatabaseType ?? string.Empty;
            if (type.IndexOf("Domain", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                DomainResponse domain;
                return this.reader.TryDomain(ip, out domain) ? domain.Domain : null;
            }
            if (type.IndexOf("ISP", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                IspResponse isp;
                return this.reader.TryIsp(ip, out isp) ? isp.Organization : null;
            }
            AsnResponse asn;
            return this.reader.TryAsn(ip, out asn) ? asn.AutonomousSystemOrganization : null;
        }
    }
}
