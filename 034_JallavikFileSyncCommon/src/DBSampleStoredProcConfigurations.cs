/*
 * Defines sample result types for stored-procedure handlers. Each result class reads its raw
 * execution code as a value of its own enum, and the bulk result holds one entity for each row
 * returned.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{

    #region NonQueryStoredProcSampleResult

    [Serializable]
    [DataContract]
    public class SampleEntityClass
    {
        /// <summary>
        /// Without [DataMember], DataContractSerializer leaves this property out, though
        /// BinaryFormatter still writes it because the class is [Serializable].
        /// </summary>
        public Guid? SampleProperty { get; set; }
    }

    [Serializable]
    [DataContract]
    public class NonQueryStoredProcSampleResult : NonQueryResult<SampleEntityClass>
    {
        public NonQueryStoredProcSampleExecutionResult GetExecutionResult()
        {
            NonQueryStoredProcSampleExecutionResult parsedResult;
            // The raw value is matched as text against member names, ignoring case, or parsed as a
            // number; anything else gives UnParseable. Example: a numeric string such as 3 parses
            // even when no member has the value 3.
            if (Enum.TryParse(this.RawExecutionResult.ToString(),
                                  /* ignoreCase */ true, out parsedResult))
            {
                return parsedResult;
            }
            return NonQueryStoredProcSampleExecutionResult.UnParseable;
        }
    }

    #endregion


    #region BulkNonQueryStoredProcSampleResult

    [Serializable]
    [DataContract]
    public class BulkNonQueryStoredProcSampleResultEntity
    {
        [DataMember]
        public Guid? SampleId { get; set; }
        [DataMember]
        public Guid? SampleBulkId { get; set; }

        [DataMember]
        public SampleEntityClass SampleEntitySource { get;set; }
    }

    [Serializable]
    [DataContract]
    public class BulkNonQueryStoredProcSampleResult 
            : NonQueryResult<BulkNonQueryStoredProcSampleResultEntity>
    {
        public BulkNonQueryStoredProcSampleExecutionResult GetExecutionResult()
        {
            BulkNonQueryStoredProcSampleExecutionResult parsedResult;
            // Parses the raw value by the same rule as above, but against the bulk enum.
            if (Enum.TryParse(this.RawExecutionResult.ToString(),
                                  /* ignoreCase */ true, out parsedResult))
            {
                return parsedResult;
            }
            return BulkNonQueryStoredProcSampleExecutionResult.UnParseable;
        }
    }
    #endregion
}
