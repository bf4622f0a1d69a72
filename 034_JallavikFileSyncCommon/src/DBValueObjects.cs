/*
 * Wrappers that each hold a single scalar result of one type; the numeric ones are nullable so a
 * database NULL stays distinct from zero.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    //See the DBManagerObjects.cs file for Enums, Base Interfaces and Classes Reference.
    [Serializable]
    [DataContract]
    public class StringResult 
        {
            [DataMember]
            public String ResultValue { get; set; }
        }

    [Serializable]
    [DataContract]
    public class LongResult 
        {
            [DataMember]
            public long? ResultValue { get; set; }
        }
    [Serializable]
    [DataContract]
    public class Int32Result
        {
            [DataMember]
            public int? ResultValue { get; set; }
        }
    [Serializable]
    [DataContract]
    public class Int16Result
        {
            [DataMember]
            public short? ResultValue { get; set; }
        }
}
