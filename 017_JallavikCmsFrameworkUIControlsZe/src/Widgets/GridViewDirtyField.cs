/*
 * Holds a grid cell's original and changed state, its client ID, and key and value maps, and can
 * be turned into JSON.
 */
using System.Collections.Generic;
using System.Web.Script.Serialization;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class GridViewDirtyField
    {
        public GridViewDirtyField()
        {
            // Both maps start empty rather than null, so callers can add entries right away and
            // serialization emits empty objects.
            KeyFields = new Dictionary<string, string>();
            ValueFields = new Dictionary<string, string>();
        }
        public string OriginalState { get; set; }
        public string DirtyState { get; set; }
        public string FieldClientID { get; set; }
        public Dictionary<string, string> KeyFields { get; set; }
        public Dictionary<string, string> ValueFields { get; set; }

        public string Serilaize()
        {
            var serialiser = new JavaScriptSerializer();
            // JavaScriptSerializer writes the public properties, and each dictionary becomes a
            // JSON object.
            return serialiser.Serialize(this);
        }
    }
}
