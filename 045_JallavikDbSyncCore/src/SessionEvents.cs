/*
 * Names sync session events; the members take the implicit values 0 to 4.
 */
using System;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    public enum SessionEvents
    {
        Ready, 
        ChangeSelected, 
        ChangeApplied, 
        BatchApplied, 
        BatchSpooled,
    }
}
