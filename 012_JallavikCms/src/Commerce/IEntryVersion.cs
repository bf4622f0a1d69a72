using System;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents the workflow for catalog entries and their inventory data
    /// </summary>
    public interface IEntryVersion
    {
        /// <summary>
        /// Unique version ID
        /// </summary>
        long VersionId { get; set; }

        /// <summary>
        /// Workflow status
        /// </summary>
        string Status { get; set; }

        /// <summary>
        /// Date that the status change took place
        /// </summary>
        DateTime Date { get; set; }

        /// <summary>
        /// Catalog entry that this status applies too
        /// </summary>
        EntryData Entry { get; set; }

        /// <summary>
        /// User that changed this status
        /// </summary>
        long UserId { get; set; }

        /// <summary>
        /// Comment describing the change in status
        /// </summary>
        string Comment { get; set; }

        /// <summary>
        /// Date that the catalog entry went live
        /// </summary>
        DateTime GoLive { get; set; }

        /// <summary>
        /// Date that the catalog entry remained live
        /// </summary>
        DateTime EndDate { get; set; }

    } // End Public Interface IEntryVersion
} // End Namespace Jallavik.Cms.Commerce
