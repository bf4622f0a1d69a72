using System;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// An internal ApplicationException subtype whose only member is a parameterless constructor.
    /// </summary>
    class SiteNotFoundException : ApplicationException 
    {
        public SiteNotFoundException() { }
    }
}
