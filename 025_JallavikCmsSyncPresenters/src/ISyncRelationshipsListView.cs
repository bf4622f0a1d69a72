/*
 * View contract for the relationships list. The presenter sets the relationships, then Bind shows
 * them.
 */
using System.Collections.Generic;
using Jallavik.Cms.Sync.Client;

namespace Jallavik.Cms.Sync.Presenters
{
    public interface ISyncRelationshipsListView : ISyncView
    {
        List<Relationship> Relationships { get; set; }

        void Bind();
    }
}
