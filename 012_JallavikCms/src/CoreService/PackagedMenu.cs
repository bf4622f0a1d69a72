using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// Describes a packaged menu.
    /// </summary>
    [Serializable]
    [DataContract]
    public class PackagedMenu
    {
        /// <summary>
        /// The menu's unique id.
        /// </summary>
        [DataMember]
        public long? MenuId { get; set; }

        /// <summary>
        /// The content language id of the menu.
        /// </summary>
        [DataMember]
        public int? MenuLanguage { get; set; }
    }
}
