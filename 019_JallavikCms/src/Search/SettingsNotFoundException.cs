using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when the settings for this search instance can't be
    /// found.
    /// </summary>
    [Serializable]
    public class SettingsNotFoundException : SearchException
    {
        /// <summary>
        /// The default message used when the search settings for the site cannot be found.
        /// </summary>
        private const string DefaultMessage = "Search settings for this site could not be found.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public SettingsNotFoundException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public SettingsNotFoundException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public SettingsNotFoundException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public SettingsNotFoundException(string message, Exception innerException) : base(message, innerException) { }
    }
}
