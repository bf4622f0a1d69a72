namespace Jallavik.Cms.Content
{
    using System;
    using System.ComponentModel;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Used for filtering content revisions by the properties specified by ContentRevisionProperty, using criteria of the filter types specified.
    /// </summary>
    [Serializable]
    public class ContentRevisionCriteria : ContentRevisionCriteria<ContentRevisionProperty>
    {
        /// <summary>
        /// Closed over ContentRevisionProperty so callers do not have to supply the type argument.
        /// </summary>
        public ContentRevisionCriteria()
            : base()
        {
        }

        public ContentRevisionCriteria(ContentRevisionProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }

    /// <summary>
    /// Used for filtering content revision by the properties specified by ContentRevisionProperty, using criteria of the filter types specified.
    /// </summary>
    [DataContract]
    [Serializable]
    public class ContentRevisionCriteria<T> : Criteria<T>, IContentRevisionCriteria, IContentCriteria
    {
        public ContentRevisionCriteria()
            : base()
        {
        }

        public ContentRevisionCriteria(T orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }

        /// <summary>
        /// Specifies whether or not to return the metadata for content revision. Defaults to false.
        /// </summary>
        [DataMember]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public bool ReturnMetadata { get; set; }
    }
}
