/*
 * Defines a UGC-scope group query with no parameters of its own, and GroupFilterEntity, a row
 * holding one group id that the taxonomy group query also returns. Its result wrapper maps the raw
 * status to a typed enum.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetGroupsForUGCScopeParameter : QueryParameter
    {       
    }

    [Serializable]
    [DataContract]
    public class GroupFilterEntity
    {
        /// <summary>
        /// Nullable, so a row may carry no id.
        /// </summary>
        [DataMember]
        public Int64? GroupId { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetGroupsForUGCScopeResult : QueryResult<GroupFilterEntity>
    {
        public GetGroupsForUGCScopeExecutionResult GetExecutionResult()
        {
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetGroupsForUGCScopeExecutionResult result);

            return (isParseable) ? result : GetGroupsForUGCScopeExecutionResult.UnParseable;
        }
    }
}
