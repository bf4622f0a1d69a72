using System;

namespace Jallavik.Sync.Entities
{
    /// <summary>The CMS sites of a sync are set up in a way that the sync cannot run with.</summary>
    [Serializable]
    public class InvalidCmsConfigurationException : Exception
    {
        public InvalidCmsConfigurationException(string message)
            : base(message)
        {
        }
    }
}
