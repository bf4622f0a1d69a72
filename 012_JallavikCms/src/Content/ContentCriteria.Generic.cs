namespace Jallavik.Cms.Content
{
    using System;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Used for filtering content items by the properties specified by ContentProperty, using criteria of the filter types specified.
    /// </summary>
    [DataContract]
    [Serializable]
    public class ContentCriteria<T> : Criteria<T>, IContentCriteria
    {
        /// <summary>
        /// Shared base for content, asset and derived content criteria.
        /// </summary>
        public ContentCriteria()
        {
        }

        public ContentCriteria(T orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }

        /// <summary>
        /// Specifies whether or not to return the metadata for content items. Defaults to false.
        /// </summary>
        [DataMember]
        public bool ReturnMetadata { get; set; }

        /// <summary>
        /// Carried as a data member, and it is part of ToCacheKey below.
        /// </summary>
        [DataMember]
        public bool FolderRecursive { get; set; }

        /// <summary>
        /// Adds ReturnMetadata and FolderRecursive to the base key, giving a key such as
        /// "...returnMetadata:FalsefolderRecursive:False".
        /// </summary>
        public override string ToCacheKey()
        {
            return base.ToCacheKey() + "returnMetadata:" + this.ReturnMetadata.ToString() + "folderRecursive:" + this.FolderRecursive.ToString();
        }
    }
}
