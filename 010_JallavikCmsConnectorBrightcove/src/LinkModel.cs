/*
 * A link as display text plus a target URL.
 */
#region


#endregion

namespace Jallavik.Cms.Connector.Brightcove
{
    public class LinkModel
    {
        public string text { get; set; }

        public string url { get; set; }
    }
}
