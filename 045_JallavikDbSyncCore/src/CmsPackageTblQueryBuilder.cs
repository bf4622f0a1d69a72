/*
 * Appends a WHERE clause to a caller-supplied select so that only rows of alias t whose
 * CmsPackageId is in the given list and that pass the TimestampFilterClause condition are kept.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// CmsPackageTblQueryBuilder class
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    public class CmsPackageTblQueryBuilder : BaseTableQueryBuilder, IPackageDefinitionSyncQueryBuilder
    {
        public CmsPackageTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        public string GeneratePackageDefinitionSyncQuery(string selectStatement, string packageIdFilter)
        {
            // The select must not already contain a WHERE, because this text starts its own.
            return selectStatement + string.Format(" WHERE t.CmsPackageId IN ({0}) and {1}", packageIdFilter, TimestampFilterClause.Generate("t"));
        }
    }
}
