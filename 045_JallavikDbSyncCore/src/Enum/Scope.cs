using System;

namespace Jallavik.DbSync.Core.Enum
{
    // Summary:
    //     Specifies the scope being synchronized.
    [Serializable]
    public enum Scope
    {
        // Summary:
        //     Specifies a Full Synchronization.
        Full,
        //
        // Summary:
        //     Specifies the History scope.
        History,
        //
        // Summary:
        //     Specifies the Workflow scope.
        Workflow,
        //
        // Summary:
        //     Specifies the Content scope.
        Content,
        //
        // Summary:
        //     Specifies the Folder scope.
        Folder,
        //
        // Summary:
        //     Specifies a custom package scope.
        Custom
    }
}
