namespace Jallavik.Cms.Framework.UI
{
    using System;

    /// <summary>
    /// The object to control custom registrations.
    /// </summary>
    public class RegistrationItem
    {
        /// <summary>
        /// Gets or sets the control id.
        /// </summary>
        public string ID { get; set; }

        /// <summary>
        /// Gets or set the file path.
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// Gets or sets the file contents.
        /// </summary>
        public string Contents { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the file has an at-keyword.
        /// </summary>
        public bool HasAtKeyword { get; set; }

        /// <summary>
        /// Gets or sets the date the file was last read.
        /// </summary>
        public DateTime ReadDateTime { get; set; }

        /// <summary>
        /// Gets or sets the type that registered the file.
        /// </summary>
        public string RegisteredByType { get; set; }

        /// <summary>
        /// Gets or sets the control that registered the file.
        /// </summary>
        public string RegisteredById { get; set; }

        /// <summary>
        /// Gets or sets the naming container that registered the file.
        /// </summary>
        public string RegisteredByNamingContainer { get; set; }
    }
}
