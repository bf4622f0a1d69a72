/*
 * Holds the outcome of the CreateTrackingDependentObjects non-query and turns its raw execution
 * result into the matching enum member.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class CreateTrackingDependentObjectsResult : NonQueryResult<CreateTrackingDependentObjectsEntity>
    {
        public CreateTrackingDependentObjectsExecutionResult GetExecutionResult()
        {
            CreateTrackingDependentObjectsExecutionResult execResult;
            // Case is ignored, and numeric text parses even when no member has that number.
            if (Enum.TryParse<CreateTrackingDependentObjectsExecutionResult>(RawExecutionResult.ToString(), true, out execResult))
            {
                return execResult;
            }
            return CreateTrackingDependentObjectsExecutionResult.UnParseable;
        }
    }
}
