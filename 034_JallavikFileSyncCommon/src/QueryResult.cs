/*
 * Defines the serializable result objects for data operations. BaseResult carries an integer
 * status code, an optional message, an exception and the stored-procedure parameters used, and
 * QueryResult<T> adds a typed record list with paging and version data. Every status check reads
 * RawExecutionResult alone: zero or above counts as success, -100 means failed parameter
 * validation and -200 a database exception. Subclasses such as CheckFolderIdExistenceResult add a
 * GetExecutionResult that maps the same code onto their own enum, falling back to UnParseable.
 * GetOperationSummary builds log text by calling the shared AppendStateDetails and then appending
 * a record count.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;

namespace Jallavik.FileSync.Common
{
    #region Entities

    /// <summary>
    /// Both members are nullable, so a consumer has to handle null separately from false or from a
    /// real id.
    /// </summary>
    [Serializable]
    [DataContract]
    public class PeerServerParentFolderStatus
    {
        [DataMember]
        public long? FolderId { get; set; }

        [DataMember]
        public bool? Exists { get; set; }
    }

    #endregion

    #region Query Result

    [Serializable]
    [DataContract]
    public abstract class BaseResult
    {
        [DataMember]
        public bool ResultParsingExceptionOccured { get; set; }

        [DataMember(IsRequired = false)]
        public string Message { get; set; }

        /// <summary>
        /// Any non-negative code passes, so 0 and positive values both count as success, while the
        /// -100 and -200 codes checked below both fail.
        /// </summary>
        public bool IsSuccessful()
        {
            return (this.RawExecutionResult >= 0);
        }

        /// <summary>
        /// To Parse the RawExecutionResult it by Enum of type GenericExecutionResult
        /// </summary>
        /// <returns>If success returns valid enum else 'UnParseable'</returns>
        public GenericExecutionResult GetBaseExecutionResult()
        {
            GenericExecutionResult result;

            // Formats the integer as text and parses it case-insensitively. A numeric string maps
            // to the enum value with that number, and UnParseable is returned only when TryParse
            // reports false.
            if (Enum.TryParse(this.RawExecutionResult.ToString(), true, out result))
            {
                return result;
            }
            else
            {
                return GenericExecutionResult.UnParseable;
            }
        }

        /// <summary>
        /// Writes a single-line state dump and ignores a null builder. With code -100, no
        /// exception, an empty message and no parameters it produces 'ExecutionResult: -100,
        /// InnerException: NULL, ResultParsingExceptionOccured: False, ParameterValidationFailed:
        /// True, DatabaseExceptionOccured: False, Message: BLANK, Parameter Details: NONE'.
        /// </summary>
        protected void AppendStateDetails(StringBuilder messageBuilder)
        {
            if (messageBuilder == null)
                return;

            messageBuilder.Append("ExecutionResult: " + this.RawExecutionResult.ToString());
            messageBuilder.Append(", InnerException: " + (this.InnerException == null ? "NULL" : this.InnerException.ToString()));
            messageBuilder.Append(", ResultParsingExceptionOccured: " + this.ResultParsingExceptionOccured);
            messageBuilder.Append(", ParameterValidationFailed: " + this.ParameterValidationFailed());
            messageBuilder.Append(", DatabaseExceptionOccured: " + this.DatabaseExceptionOccured());
            messageBuilder.Append(", Message: " + (String.IsNullOrEmpty(this.Message) ? "BLANK" : this.Message));
            messageBuilder.Append(", Parameter Details: ");
            if (this.Parameters != null && this.Parameters.Count > 0)
            {
                foreach (StoredProcParam param in this.Parameters)
                {
                    // Each parameter is written as Name: 'Value' with nothing between entries, so
                    // two parameters appear as A: '1'B: '2'.
                    messageBuilder.Append(string.Format("{0}: '{1}'", param.Name, (param.Value == null ? "NULL" : param.Value.ToString())));
                }
            }
            else
            {
                messageBuilder.Append("NONE");
            }
        }

        /// <summary>
        /// -100 and -200 are the only codes with named checks here. Both are negative, so
        /// IsSuccessful is false whenever either check returns true.
        /// </summary>
        public bool ParameterValidationFailed()
        {
            return (this.RawExecutionResult == -100 ? true : false);
        }

        public bool DatabaseExceptionOccured()
        {
            return (this.RawExecutionResult == -200 ? true : false);
        }

        [DataMember]
        public Exception InnerException { get; set; }

        /// <summary>
        /// This is the single value behind IsSuccessful, both check methods and every
        /// GetExecutionResult, so set it before calling any of them.
        /// </summary>
        [DataMember]
        public int RawExecutionResult { get; set; }

        [DataMember]
        public System.Collections.Generic.List<StoredProcParam> Parameters { get; set; }
    }

    [Serializable]
    [DataContract]
    public class QueryResult<T> : BaseResult, IPagedResult where T : new()
    {
        [DataMember]
        public List<T> Records { get; set; }

        [DataMember]
        public bool MoreItemsAvailable { get; set; }

        [DataMember]
        public List<Guid> RemovedItems { get; set; }

        [DataMember]
        public long Version { get; set; }

        public string GetOperationSummary()
        {
            StringBuilder operationSummary = new StringBuilder();
            this.AppendStateDetails(operationSummary);
            // A null Records list is reported as 0, the same as an empty list, so the summary
            // cannot tell the two apart.
            operationSummary.Append(", Record Count: " + (this.Records == null ? 0 : this.Records.Count));
            return operationSummary.ToString();
        }
    }

    [Serializable]
    [DataContract]
    public class CheckFolderIdExistenceResult : QueryResult<CheckFolderIdExistenceEntity>
    {
        public CheckFolderIdExistenceExecutionResult GetExecutionResult()
        {
            CheckFolderIdExistenceExecutionResult result;

            // This uses the same parse pattern as GetBaseExecutionResult but against this
            // operation's own enum, so one integer can map to a different member name here.
            if (Enum.TryParse(this.RawExecutionResult.ToString(), true, out result))
            {
                return result;
            }
            else
            {
                return CheckFolderIdExistenceExecutionResult.UnParseable;
            }
        }
    }

    #endregion
}
