/*
 * View contract for reviewing sync conflicts. The presenter fills four lists, one per conflict
 * type, and then calls Bind to display them.
 */
using System.Collections.Generic;
using Jallavik.Cms.Sync.Client;

namespace Jallavik.Cms.Sync.Presenters
{
    public interface ISyncConflictReviewView : ISyncView
    {
        List<ConflictReviewData> UserConflicts { get; set; }
        List<ConflictReviewData> FolderConflicts { get; set; }
        List<ConflictReviewData> MetadataConflicts { get; set; }
        List<ConflictReviewData> EmailConflicts { get; set; }
        void Bind();
    }
}
