/*
 * Names the content collection fields that criteria sort or filter by, followed by the names the
 * collection data layer uses.
 */
using System.ComponentModel;

namespace Jallavik.Cms.Common
{
    public enum ContentCollectionProperty
    {
        Id,
        Title,
        Description,
        Template,
        FolderId,
        UserId,
        DateCreated,
        LastEditDate,
        Status,
        /// <summary>
        /// These attributes hide IsPublished and HasBeenPublished from designers and IntelliSense;
        /// Published still reaches IsPublished's value, 9.
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        IsPublished,
        IsApprovalRequired,
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        HasBeenPublished,
        /// <summary>
        /// The names the collection DAL uses.
        /// </summary>
        Published = IsPublished,
        /// <summary>
        /// Without the explicit value, Recursive would follow Published, 9, and become 10, clashing
        /// with IsApprovalRequired; starting at HasBeenPublished plus one gives it 12 and the next
        /// three 13 to 15.
        /// </summary>
        Recursive = HasBeenPublished + 1,
        EditorFName,
        EditorLName,
        DynamicReplicationMethod
    }
}
