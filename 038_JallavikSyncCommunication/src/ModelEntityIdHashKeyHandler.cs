/*
 * Turns the id filters of a sync request into a hash string that identifies the set of entities a
 * scope model covers. GenerateHashKey picks the filter key for the model, or its id and language
 * keys, and the private overloads gather, sort and hash those values with HashGenerator's xxHash
 * string. Sorting makes the key independent of the order the ids arrive in, so equal filters give
 * equal keys. Unmapped models, missing keys and empty lists all give null.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.Sync.Framework;


namespace Jallavik.Sync.Communication
{
    /// <summary />
    internal static class ModelEntityIdHashKeyHandler
    {
        #region Methods - Internal, Static

        /// <summary />
        internal static String GenerateHashKey(SyncScopeModel model, Dictionary<String, List<String>> optionalScopeFilters)
        {
            // Content and taxonomy are keyed by both an id list and a language list; every other
            // mapped model uses an id list alone.
            switch (model)
            {
                case SyncScopeModel.Package:
                    return GenerateEntitySyncHashKey("packagedefnids", optionalScopeFilters);

                case SyncScopeModel.Content:
                    return GenerateEntitySyncHashKey("contentids", "contentlanguages", optionalScopeFilters);

                case SyncScopeModel.Folder:
                    return GenerateEntitySyncHashKey("folderids", optionalScopeFilters);

                case SyncScopeModel.User:
                    return GenerateEntitySyncHashKey("userids", optionalScopeFilters);

                case SyncScopeModel.Group:
                    return GenerateEntitySyncHashKey("groupids", optionalScopeFilters);

                case SyncScopeModel.Taxonomy:
                    return GenerateEntitySyncHashKey("taxonomyids", "taxonomylanguages", optionalScopeFilters);

                case SyncScopeModel.Menu:
                    return GenerateEntitySyncHashKey("menuids", optionalScopeFilters);

                case SyncScopeModel.Collection:
                    return GenerateEntitySyncHashKey("collectionids", optionalScopeFilters);
              
                default:
                    // Any other model gets no key, and SyncScopeModelLoader passes that null on as
                    // the hash.
                    return null;
            }
        }

        #endregion

        #region Methods - Private, Static
        
        /// <summary />
        private static String GenerateEntitySyncHashKey(String key, Dictionary<String, List<String>> optionalScopeFilters)
        {
            String entityIdHashKey = null;

            List<String> ids = new List<String>();

            // A missing key and a key that holds null are both treated as no filter, which ends in
            // a null result.
            if (optionalScopeFilters.ContainsKey(key) && optionalScopeFilters[key] != null)
            {
                ids.AddRange(optionalScopeFilters[key]);
            }

            if (ids == null || ids.Count == 0)
            {
                return null;
            }

            // Sorted and de-duplicated before hashing, so ["7", "3", "7"] and ["3", "7"] both hash
            // ["3", "7"]. OrderBy uses the default string comparer, so "12" sorts before "5".
            ids = ids.OrderBy(p => p).Distinct().ToList();

            entityIdHashKey = HashGenerator.GenerateXXHashString(ids);

            if (!String.IsNullOrEmpty(entityIdHashKey))
            {
                return entityIdHashKey;
            }

            // A null or empty hash string is reported as no key.
            return null;
        }


        /// <summary />
        private static String GenerateEntitySyncHashKey(String key1, String key2, Dictionary<String, List<String>> optionalScopeFilters)
        {
            String entityIdHashKey = null;

            List<String> ids1 = null,
                         ids2 = null;

            if (optionalScopeFilters.ContainsKey(key1) && optionalScopeFilters[key1] != null)
            {
                ids1 = optionalScopeFilters[key1];
            }

            if (optionalScopeFilters.ContainsKey(key2) && optionalScopeFilters[key2] != null)
            {
                ids2 = optionalScopeFilters[key2];
            }

            // The two lists go to CollectionHelper.RemoveDuplicates only when they have the same
            // length, so that they can be read as id and language pairs. Its returned lists
            // replace both only when it reports success.
            if (ids1 != null && 
                ids2 != null && 
                ids1.Count == ids2.Count)
            {
                var results = CollectionHelper.RemoveDuplicates(ids1, ids2);

                if (results.Success != null &&
                    results.Success.Value)
                {
                    ids1 = results.IdCollection;
                    ids2 = results.ValueCollection;
                }
            }

            var uniqueIds = new List<String>();

            if (ids1 != null)
            {
                uniqueIds.AddRange(ids1);
            }

            if (ids2 != null)
            {
                uniqueIds.AddRange(ids2);
            }

            if (uniqueIds == null || uniqueIds.Count == 0)
            {
                return null;
            }

            // Ids and languages are merged into one list and sorted without Distinct, so repeated
            // values stay in the hash input. Example: ids ["12", "5"] with languages ["en", "en"],
            // if the helper leaves them unchanged, hash as ["12", "5", "en", "en"].
            uniqueIds = uniqueIds.OrderBy(p => p).ToList();

            entityIdHashKey = HashGenerator.GenerateXXHashString(uniqueIds);

            if (!String.IsNullOrEmpty(entityIdHashKey))
            {
                return entityIdHashKey;
            }

            return null;
        }

        #endregion
    }
}
