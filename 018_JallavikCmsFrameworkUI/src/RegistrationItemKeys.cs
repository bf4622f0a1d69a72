namespace Jallavik.Cms.Framework.UI
{
    using System.Collections.Generic;

    /// <summary>
    /// Represents a cached item registration item.
    /// </summary>
    internal class RegistrationItemKeys
    {
        /// <summary>
        /// Initializes a new instance of the RegistrationItemKeys class.
        /// </summary>
        public RegistrationItemKeys()
        {
            // Starts with an empty list so callers can add keys without a null check.
            this.Keys = new List<string>();
        }

        /// <summary>
        /// Gets or sets the registration keys.
        /// </summary>
        public List<string> Keys { get; set; }

        /// <summary>
        /// Gets or sets the handler.
        /// </summary>
        public string Handler { get; set; }
    }
}
