/*
 * Plain data holder pairing an object's id and name with its sync conflict type and a reviewed
 * flag.
 */
using System;

using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{
    public class ConflictReviewData
    {
        public Int64 ObjectId { get; set; }
        public string ObjectName { get; set; }
        public SyncConflictType Type { get; set; }
        public Boolean IsReviewed { get; set; }
    }
}
