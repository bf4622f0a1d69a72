/*
 * Extends ContentData with one revision's history id, comment, insertion time and approver ids,
 * all plain settable properties.
 */
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    [Serializable()]
    public class ContentRevisionData : ContentData
    {
        public long HistoryId { get; set; }
        public string HistoryComment { get; set; }
        public DateTime DateInserted { get; set; }
        public string ApprovedIds { get; set; }
    }
}
