/*
 * Maps a request's scope provider to named id and language filters taken from its optional
 * parameters. Each handled provider adds one or two entries under fixed lower-case keys, and
 * DomainSync and FolderSync both yield only "folderids". The lists go in as the same references
 * the parameters hold, not copies, so later changes show on both sides, and a null list is stored
 * as null. A provider not named here, such as UserGeneratedContentSync, gets an empty dictionary.
 */
using Jallavik.DbSync.Core.Enum;
using System.Collections.Generic;

namespace Jallavik.DbSync.Core
{
    public static class DataSyncScopeFilterHandler
    {
        /// <summary>
        /// Adds the scope filters to the ConfigurationSchema
        /// </summary>
        public static Dictionary<string, List<string>> AddScopeFiltersToParams(CreateDataSyncRequestParameters parameters)
        {
            // A fresh dictionary is made per call, and each case adds distinct keys, so no Add
            // below can collide with an earlier key.
            Dictionary<string, List<string>> filters = new Dictionary<string, List<string>>();

            switch (parameters.DBSyncScopeProvider)
            {
                case SyncScopeProvider.ContentSync:
                    filters.Add("contentids", parameters.OptionalParameters.ContentIds);
                    filters.Add("contentlanguages", parameters.OptionalParameters.ContentLanguages);
                    break;
                // Domain sync falls through to the folder case and is filtered by folder ids only.
                case SyncScopeProvider.DomainSync:
                case SyncScopeProvider.FolderSync:
                    filters.Add("folderids", parameters.OptionalParameters.FolderIds);
                    break;
                case SyncScopeProvider.PackageDefinitionSync:
                    filters.Add("packagedefnids", parameters.OptionalParameters.PackageIds);
                    break;
                case SyncScopeProvider.UsersSync:
                    filters.Add("userids", parameters.OptionalParameters.UserIds);
                    break;
                case SyncScopeProvider.GroupsSync:
                    filters.Add("groupids", parameters.OptionalParameters.GroupIds);
                    break;
                case SyncScopeProvider.TaxonomySync:
                    filters.Add("taxonomyids", parameters.OptionalParameters.TaxonomyIds);
                    filters.Add("taxonomylanguages", parameters.OptionalParameters.TaxonomyLanguages);
                    break;
                case SyncScopeProvider.MenuSync:
                    filters.Add("menuids", parameters.OptionalParameters.MenuIds);
                    break;
                case SyncScopeProvider.CollectionSync:
                    filters.Add("collectionids", parameters.OptionalParameters.CollectionIds);
                    break;
                default:
                    break;

            }
            return filters;
        }
    }
}
