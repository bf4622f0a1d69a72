/*
 * Shared base for the playlist and video models, carrying the JSON id.
 */
#region

using Newtonsoft.Json;

#endregion

namespace Jallavik.Cms.Connector.Brightcove
{
    public class BaseModel
    {
        public string id { get; set; }
    }
}
