using System;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// A collection of sortable email message properties.
    /// </summary>
    public enum EmailMessageProperty
    {
        /// <summary>
        /// The message ID.
        /// </summary>
        Id,

        /// <summary>
        /// The message title.
        /// </summary>
        Title,

        /// <summary>
        /// The message body.
        /// </summary>
        Text,

        /// <summary>
        /// The message subject.
        /// </summary>
        Subject,

        /// <summary>
        /// The language ID.
        /// </summary>
        LanguageId,

        /// <summary>
        /// The message type.
        /// </summary>
        Type,

        /// <summary>
        /// Whether this message is the default for its language.
        /// </summary>
        IsDefault,
    }
}
