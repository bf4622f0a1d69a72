/*
 * Page fields, with a none member at zero placed ahead of Id.
 */
using System;

namespace Jallavik.Cms.Marketing
{
    public enum PageProperty
    {
        none, 
        Id, 
        Enabled, 
        Name, 
        Path, 
        StartDate, 
        EndDate,
        Type
    }
}
