using System;

namespace Jallavik.DbSync.Core.Enum
{
    // Summary:
    //     Specifies the action that is taken when a conflict is detected by the database
    //     synchronization provider, and the conflict's ConflictResolutionPolicy is set
    //     to Microsoft.Synchronization.Data.ConflictResolutionPolicy.ApplicationDefined.
    [Serializable]
    public enum ConflictAction
    {
        // Summary:
        //     Specifies that destination row always wins a conflict.
        DestinationWins = 1,
        //
        // Summary:
        //     Specifies that the source (remote) row always wins a conflict.
        SourceWins = 2,

        // The names 033 (Jallavik.DbSync.Framework) gives the same actions.
        Stop = DestinationWins,
        Continue = SourceWins,
    }
}
