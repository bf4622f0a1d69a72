/*
 * Defines a UGC-scope user query with no parameters of its own, the UserFilterEntity row holding
 * one user id, and a result wrapper mapping the raw status to a typed enum.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetUsersForUGCScopeParameter : QueryParameter
    {
    }

    [Serializable]
    [DataContract]
    public class UserFilterEntity
    {
        /// <summary>
        /// Not nullable, unlike GroupId, so a missing id arrives as 0.
        /// </summary>
        [DataMember]
        public Int64 UserId { get; set; }
    }

    [Serializable]
    [DataContract]
    public class GetUsersForUGCScopeResult : QueryResult<UserFilterEntity>
    {
        public GetUsersForUGCScopeExecutionResult GetExecutionResult()
        {
            var isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out GetUsersForUGCScopeExecutionResult result);

            return (isParseable) ? result : GetUsersForUGCScopeExecutionResult.UnParseable;
        }
    }
}
