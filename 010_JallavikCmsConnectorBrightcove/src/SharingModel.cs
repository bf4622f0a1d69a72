/*
 * Sharing details for a video: three flags that default to false, plus two ids kept as strings.
 */
#region


#endregion

namespace Jallavik.Cms.Connector.Brightcove
{
    public class SharingModel
    {
        public bool by_external_acct { get; set; }

        public string by_id { get; set; }

        public string source_id { get; set; }

        public bool to_external_acct { get; set; }

        public bool by_reference { get; set; }
    }
}
