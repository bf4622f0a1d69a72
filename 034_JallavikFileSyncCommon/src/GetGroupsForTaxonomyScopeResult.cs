/*
 * Wraps a taxonomy-scope group query's rows as GroupFilterEntity items, the row type the UGC group
 * query also uses, and maps the raw status to a typed enum, falling back to UnParseable.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetGroupsForTaxonomyScopeResult : QueryResult<GroupFilterEntity>
    {
        public GetGroupsForTaxonomyScopeExecutionResult GetExecutionResult()
        {
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetGroupsForTaxonomyScopeExecutionResult result);

            return (isParseable) ? result : GetGroupsForTaxonomyScopeExecutionResult.UnParseable;
        }
    }
}
