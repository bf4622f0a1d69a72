/*
 * View contract for profile screens. The presenter sets the profile, the package content tree and
 * the scope configurations, then calls Bind.
 */
using Jallavik.Cms.Sync.Client;
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Presenters
{
    public interface ISyncProfileView : ISyncView
    {
        Profile Data { get; set; }

        ContentNode PackageContent { get; set; }

        List<ScopeConfiguration> ScopeConfigs { get; set; }

        void Bind();
    }
}
