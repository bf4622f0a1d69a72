/*
 * Defines the data-contract parameter and result types for several peer actions. Most parameters
 * derive from QueryParameter and so also carry its optional Version, MaxRows and
 * ConnectionStringName; LoadParallelEntityScopeModelParameter does not. Query-style results derive
 * from QueryResult<T> and the scope-model result from NonQueryResult<T>. Each of the four result
 * classes adds a GetExecutionResult that parses RawExecutionResult into its own enum and returns
 * UnParseable when TryParse fails.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    #region WCF Params

    [Serializable]
    [DataContract]
    public class GetContentRelUrlByAssetIdParameter : QueryParameter
    {
        [DataMember]
        public string AssetIdFilter { get; set; }

        [DataMember]
        public long? ParentContentId { get; set; }

        [DataMember(IsRequired = false)]
        public int? ParentContentLanguageId { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetEntitiesForCollectionScopeParameter : QueryParameter
    {
        /// <summary>
        /// Holds XML as a string. The menu parameter below has the same single member but is a
        /// separate type, so one cannot be passed in place of the other.
        /// </summary>
        [DataMember]
        public string PackageXML { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetContentsForCollectionScopeResult : QueryResult<ContentFilterEntity>
    {
        /// <summary>
        /// Uses the same parse pattern as BaseResult.GetBaseExecutionResult, against this result's
        /// own enum.
        /// </summary>
        public GetContentsForCollectionScopeExecutionResult GetExecutionResult()
        {
            GetContentsForCollectionScopeExecutionResult result;

            if (Enum.TryParse(this.RawExecutionResult.ToString(), true, out result))
            {
                return result;
            }
            else
            {
                return GetContentsForCollectionScopeExecutionResult.UnParseable;
            }
        }
    }

    [Serializable]
    [DataContract]
    public class GetEntitiesForMenuScopeParameter : QueryParameter
    {
        [DataMember]
        public string PackageXML { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetContentsForMenuScopeResult : QueryResult<ContentFilterEntity>
    {
        public GetContentsForMenuScopeExecutionResult GetExecutionResult()
        {
            GetContentsForMenuScopeExecutionResult result;

            if (Enum.TryParse(this.RawExecutionResult.ToString(), true, out result))
            {
                return result;
            }
            else
            {
                return GetContentsForMenuScopeExecutionResult.UnParseable;
            }
        }
    }

    [Serializable]
    [DataContract]
    public class LoadParallelEntityScopeModelParameter
    {
        [DataMember]
        public SyncScopeModel? TargetModel { get; set; }

        [DataMember]
        public string EntityIdHashKey { get; set; }
    }

    [Serializable]
    [DataContract]
    public class LoadParallelEntityScopeModelEntity
    {
    }

    [Serializable]
    [DataContract]
    public class LoadParallelEntityScopeModelResult : NonQueryResult<LoadParallelEntityScopeModelEntity>
    {
        public LoadParallelEntityScopeModelExecutionResult GetExecutionResult()
        {
            LoadParallelEntityScopeModelExecutionResult result;

            if (Enum.TryParse(this.RawExecutionResult.ToString(), true, out result))
            {
                return result;
            }
            else
            {
                return LoadParallelEntityScopeModelExecutionResult.UnParseable;
            }
        }
    }

    [Serializable]
    [DataContract]
    public abstract class NonQueryResult<T> : BaseResult where T : new()
    {
        [DataMember]
        public List<T> ExecutionResults { get; set; }

        public string GetOperationSummary()
        {
            StringBuilder operationSummary = new StringBuilder();
            this.AppendStateDetails(operationSummary);
            // Nothing is appended when the list is null or empty. Otherwise entries are joined by
            // ', ', each using its own ToString, with null entries shown as NULL; three entries A,
            // null and B give 'ExecutionResults: A, NULL, B'.
            if (this.ExecutionResults != null && this.ExecutionResults.Count > 0)
            {
                operationSummary.Append("ExecutionResults: ");
                for (int resultCounter = 0; resultCounter < this.ExecutionResults.Count; resultCounter++)
                {
                    if (resultCounter == 0)
                    {
                        operationSummary.Append(this.ExecutionResults[resultCounter] == null ? "NULL" : this.ExecutionResults[resultCounter].ToString());
                    }
                    else
                    {
                        operationSummary.Append(this.ExecutionResults[resultCounter] == null ? ", NULL" : ", " + this.ExecutionResults[resultCounter].ToString());
                    }
                }
            }

            return operationSummary.ToString();
        }
    }

    [Serializable]
    [DataContract]
    public class GetAliasTargetDetailsParameter : QueryParameter
    {
        [DataMember]
        public string AliasName { get; set; }

        [DataMember]
        public long? SiteId { get; set; }

        [DataMember]
        public int? LanguageId { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetAliasTargetDetailsEntity
    {
        /// <summary>
        /// Every member except the two strings is nullable, so missing values arrive as null rather
        /// than zero or false.
        /// </summary>
        [DataMember]
        public string AliasTargetUrl { get; set; }

        [DataMember]
        public int? AliasTypeId { get; set; }

        [DataMember]
        public string QueryString { get; set; }

        [DataMember]
        public int? QueryStringAction { get; set; }

        [DataMember]
        public bool? Enabled { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetAliasTargetDetailsResult : QueryResult<GetAliasTargetDetailsEntity>
    {
        /// <summary>
        /// Same parse pattern as the other GetExecutionResult methods, against the alias enum.
        /// </summary>
        public GetAliasTargetDetailsExecutionResult GetExecutionResult()
        {
            GetAliasTargetDetailsExecutionResult result;

            if (Enum.TryParse(this.RawExecutionResult.ToString(), true, out result))
            {
                return result;
            }
            else
            {
                return GetAliasTargetDetailsExecutionResult.UnParseable;
            }
        }
    }

    #endregion
}
