/*
 * Holds an asset content item: the ContentData fields plus a string asset id and the file's bytes.
 * Ten properties that do not apply to assets stay as plain auto-properties, but they are marked
 * obsolete and hidden from the editor. Validation adds no checks of its own.
 */
namespace Jallavik.Cms.Content
{
    using System;
    using System.ComponentModel;
    using Jallavik.Cms.Common;

    /// <summary>
    /// This class is representation of Jallavik CMS400.NetAssetData class(Asset).
    /// </summary>
    [Serializable]
    public class ContentAssetData : ContentData
    {
        /// <summary>
        /// This property and the nine after it are marked obsolete and hidden from the editor. They
        /// still store and return values, so code that uses them compiles, with a warning.
        /// </summary>
        [Obsolete("Not applicable to this class"), EditorBrowsable(EditorBrowsableState.Never)]
        public bool IsXmlInherited { get; set; }

        [Obsolete("Not applicable to this class"), EditorBrowsable(EditorBrowsableState.Never)]
        public long XmlInheritedFrom { get; set; }

        [Obsolete("Not applicable to this class"), EditorBrowsable(EditorBrowsableState.Never)]
        public object LegacyData { get; set; }

        [Obsolete("Not applicable to this class"), EditorBrowsable(EditorBrowsableState.Never)]
        public XmlConfigData XmlConfiguration { get; set; }

        [Obsolete("Not applicable to this class"), EditorBrowsable(EditorBrowsableState.Never)]
        public string StyleSheet { get; set; }

        [Obsolete("Not applicable to this class"), EditorBrowsable(EditorBrowsableState.Never)]
        public string MediaText { get; set; }

        [Obsolete("Not applicable to this class"), EditorBrowsable(EditorBrowsableState.Never)]
        public string HyperLink { get; set; }

        [Obsolete("Not applicable to this class"), EditorBrowsable(EditorBrowsableState.Never)]
        public string Html { get; set; }

        [Obsolete("Not applicable to this class"), EditorBrowsable(EditorBrowsableState.Never)]
        public string TemplateConfiguration { get; set; }

        [Obsolete("Not applicable to this class"), EditorBrowsable(EditorBrowsableState.Never)]
        public long FlagDefId { get; set; }

        public string AssetId { get; set; }

        /// <summary>
        /// The file content is held whole in memory as a byte array.
        /// </summary>
        public byte[] File { get; set; }

        /// <summary>
        /// Only calls the base, so an asset gets exactly the checks that ContentData makes.
        /// </summary>
        public override Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults Validate()
        {
            return base.Validate();
        }
    }
}
