using System.Collections.Generic;
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Common.EkFileSyncScopeFilterExtensions
{
    /// <summary>Turns the sync service's scope filter into the CMS profile's one.</summary>
    public static class EkFileSyncScopeFilterExtension
    {
        /// <summary>A CMS scope filter with copies of the filter's lists and its attribute mask.</summary>
        public static Jallavik.Cms.CoreService.FileSyncScopeFilter ToFileSyncScopeFilterInstance(this EkFileSyncScopeFilter filter)
        {
            var result = new Jallavik.Cms.CoreService.FileSyncScopeFilter();
            if (filter == null)
            {
                return result;
            }

            result.ExcludedFileNames = new List<string>(filter.FileNameExcludes ?? new List<string>());
            result.IncludedFileNames = new List<string>(filter.FileNameIncludes ?? new List<string>());
            result.ExcludedSubFolders = new List<string>(filter.SubdirectoryExcludes ?? new List<string>());
            result.IncludedSubFolders = new List<string>(filter.SubdirectoryIncludes ?? new List<string>());
            result.FileAttributeExcludeMask = filter.AttributeExcludeMask;
            return result;
        }
    }
}
