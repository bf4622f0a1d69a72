using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.DxH
{
	/// <summary>
    /// This class is an object translation of the database record that stores CMS Identification information corresponding to the DXH tables associated to a connection/mapping
    /// <example>CMS Data includes Id, Language and Type</example>
    /// </summary>
    [Serializable]
    public class DxHCmsMappingData : CmsData<DxHCmsMappingData>
    {
        /// <summary>
        /// The DxHMapping Id that this record corresponds with, from the database
        /// </summary>
        public long MappingId { get; set; }

        /// <summary>
        /// The CMS Type, Content, Media, Collection or DynamicFolder
        /// </summary>
        public EkEnumeration.CMSObjectTypes ObjectType { get; set; }

        /// <summary>
        /// The CMS Id
        /// </summary>
        public long ObjectId { get; set; }

        /// <summary>
        /// The language this specific CMS Content is in
        /// </summary>
        public long LanguageId { get; set; }

        /// <summary>
        /// The unique ID that corresponds with an DXH item's unique ID that may be looked up via XML Connection/Adapter GUIDs via the DptFolder object
        /// </summary>
        public string ExternalObjectId { get; set; }
    }
}
