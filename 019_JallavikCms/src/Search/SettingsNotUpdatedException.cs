using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents an exception thrown when attempt at updating the search settings failed.
    /// </summary>
    [Serializable]
    public class SettingsNotUpdatedException : SearchException
    {
        /// <summary>
        /// The default message used when updating the search settings fails.
        /// </summary>
        private const string DefaultMessage = "An attempt to update search settings has failed.";

        /// <summary>
        /// Constructor.
        /// </summary>
        public SettingsNotUpdatedException() : base(DefaultMessage) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        public SettingsNotUpdatedException(string message) : base(message) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public SettingsNotUpdatedException(Exception innerException) : base(DefaultMessage, innerException) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="message">
        /// The exception message.
        /// </param>
        /// <param name="innerException">
        /// The inner exception.
        /// </param>
        public SettingsNotUpdatedException(string message, Exception innerException) : base(message, innerException) { }
    }
}
