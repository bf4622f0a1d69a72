/*
 * Holds a user's geographic location and computes the great-circle distance in kilometres between
 * two locations using the haversine formula, with coordinates given in degrees.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable]
    public class UserLocationData
    {
        private static double EARTH_DIAMETER = 12756.4; // KM
        private static double PI = 3.14159265;
        private static double RAD_CONVERT = PI / 180;

        public string CountryCode { get; set; }
        public string CountryName { get; set; }
        public string Region { get; set; } // US State or "Province"
        public string City { get; set; }
        public string PostalCode { get; set; }
        public string Organization { get; set; }
        public string Domain { get; set; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public int DMACode { get; set; }
        public int AreaCode { get; set; }
        public string RegionName { get; set; }
        public int MetroCode { get; set; }

        public double Distance(UserLocationData loc)
        {
            double lat1Rad = this.Latitude;
            double lon1Rad = this.Longitude;
            double lat2Rad = loc.Latitude;
            double lon2Rad = loc.Longitude;

            lat1Rad *= RAD_CONVERT;
            lat2Rad *= RAD_CONVERT;

            double latDif = lat2Rad - lat1Rad;
            // Only the difference is converted for longitude, while each latitude is converted on
            // its own because its cosine is needed below.
            double lonDif = (lon2Rad - lon1Rad) * RAD_CONVERT;

            double root = Math.Pow(Math.Sin(latDif/2), 2) + Math.Cos(lat1Rad) * Math.Cos(lat2Rad) * Math.Pow(Math.Sin(lonDif/2), 2);

            // Multiplying by the diameter equals 2R times atan2, giving kilometres. Example: two
            // points one degree of latitude apart at the same longitude give root ≈ 7.615e-5 and
            // about 111.3 km; identical points give 0. A null loc throws NullReferenceException.
            return EARTH_DIAMETER * Math.Atan2(Math.Sqrt(root), Math.Sqrt(1-root));           
        }
    }
}
