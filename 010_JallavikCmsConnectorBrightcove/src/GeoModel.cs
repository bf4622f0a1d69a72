/*
 * Geo-restriction data; both flags read as false when unset.
 */
#region


#endregion

namespace Jallavik.Cms.Connector.Brightcove
{
    public class GeoModel
    {
        public string countries { get; set; }

        public bool exclude_countries { get; set; }

        public bool restricted { get; set; }
    }
}
