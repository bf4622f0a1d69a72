/*
 * Describes a query that takes a folder id and returns rows that each hold one parent folder id.
 * Its result wrapper maps the raw status to a typed enum, or UnParseable when no name matches.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetParentFoldersParameter : QueryParameter
    {
        [DataMember]
        public Int64? FolderId { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetParentFoldersEntity
    {
        /// <summary>
        /// Nullable, so a row may hold null instead of an id.
        /// </summary>
        [DataMember]
        public Int64? ParentFolderId { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetParentFoldersResult : QueryResult<GetParentFoldersEntity>
    {
        public GetParentFoldersExecutionResult GetExecutionResult()
        {
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetParentFoldersExecutionResult result);

            return (isParseable) ? result : GetParentFoldersExecutionResult.UnParseable;
        }
    }
}
