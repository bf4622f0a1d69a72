/*
 * Wraps a taxonomy-scope user query's rows as UserFilterEntity items, the row type the UGC user
 * query also uses. It maps the raw status to a typed enum, falling back to UnParseable.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetUsersForTaxonomyScopeResult : QueryResult<UserFilterEntity>
    {
        public GetUsersForTaxonomyScopeExecutionResult GetExecutionResult()
        {
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetUsersForTaxonomyScopeExecutionResult result);

            return (isParseable) ? result : GetUsersForTaxonomyScopeExecutionResult.UnParseable;
        }
    }
}
