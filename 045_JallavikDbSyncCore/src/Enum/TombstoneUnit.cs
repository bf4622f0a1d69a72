/*
 * Day, Month and Year carry values 0, 1 and 2 and are the serialized unit names.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.DbSync.Core.Enum
{
    [Serializable]
    [DataContract]
    public enum TombstoneUnit
    {
        [EnumMember]
        Day,
        [EnumMember]
        Month,
        [EnumMember]
        Year
    }
}
