/*
 * Looks up the parent folder IDs of one folder by resolving the site's connection string name,
 * running a parent-folders query through a handler and flattening the returned records into a list
 * of IDs.
 */
namespace Jallavik.Sync.Communication
{
    using System.Collections.Generic;
    using System.Linq;
    using Jallavik.FileSync.Common;

    internal static class FolderParentRetriever
    {
        internal static List<long> GetFolderParents(long folderId, string connectionInfo, string sitePath)
        {
            string connectionStringName = null;
            if (ConnStringHelper.GetConnStringName(SiteDBCommonData.GetInstance(), connectionInfo, sitePath, out connectionStringName))
            {
                GetParentFoldersParameter parameters = new GetParentFoldersParameter();
                parameters.FolderId = folderId;
                parameters.ConnectionStringName = connectionStringName;
                GetParentFoldersHandler handler = new GetParentFoldersHandler();
                var resultEntity = handler.Execute(parameters);
                if (resultEntity.IsSuccessful() && resultEntity.Records != null)
                {
                    // Records without a parent are dropped, so parents 4, null and 9 give [4, 9];
                    // a null return means a failed lookup or query, not an empty result.
                    return resultEntity.Records.Where(p => p.ParentFolderId.HasValue).Select(p => p.ParentFolderId.Value).ToList();
                }
            }

            return null;
        }
    }
}
