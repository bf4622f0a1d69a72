/*
 * View contract for custom configuration. It holds a scope configuration and the names of the
 * available entities, which Bind displays.
 */
using Jallavik.Cms.Sync.Client;
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Presenters
{
    public interface ISyncCustomConfigView : ISyncView
    {
        ScopeConfiguration scopeConfig { get; set; }

        List<string> AvaillableEntities { get; set; }

        void Bind();
    }
}
