using Jallavik.Cms.Widget.Serialization;
using System.Xml.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Widget.Helpers 
{
    /// <summary />
    public class WidgetSettingsHelper 
    {
        /// <summary />
        public const string DefaultSettingsKey = "[default]";

        /// <summary />
        public const long AnonymousUserId = -1;

        /// <summary />
        public WidgetSettingsHelper() 
        {
        }
    }
}
