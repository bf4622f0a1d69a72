/*
 * Names a database recovery model; the members take the implicit values 0 to 2.
 */
using System;

namespace Jallavik.DbSync.Core.Enum
{
    [Serializable]
    public enum RecoveryModel
    {
        FULL,
        BULK_LOGGED,
        SIMPLE,
    }
}
