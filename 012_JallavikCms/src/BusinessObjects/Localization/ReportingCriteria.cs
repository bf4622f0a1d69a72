namespace Jallavik.Cms.BusinessObjects.Localization
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Query options for localization reports, sorted by content id in ascending order by default.
    /// </summary>
    [Serializable]
    public class ReportingCriteria : Criteria<ReportingProperty>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="T:ReportingCriteria"/> class.
        /// </summary>
        public ReportingCriteria()
            : this(ReportingProperty.ContentId, EkEnumeration.OrderByDirection.Ascending)
        {
            // The metadata name list starts empty rather than null, so callers can add names right
            // away.
            GetMetadataNames = new List<string>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="T:ReportingCriteria"/> class.
        /// </summary>
        /// <param name="orderByField">The order by field.</param>
        /// <param name="orderByDirection">The order by direction.</param>
        public ReportingCriteria(ReportingProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
            GetMetadataNames = new List<string>();
        }

        /// <summary>
        /// When true the folder filter also takes in subfolders.
        /// </summary>
        public bool FolderRecursive { get; set; }

        /// <summary>
        /// Asks for metadata to be returned; GetMetadataNames narrows which fields are meant.
        /// </summary>
        public bool GetMetadata { get; set; }

        public System.Collections.Generic.List<string> GetMetadataNames { get; set; }
    }
}
