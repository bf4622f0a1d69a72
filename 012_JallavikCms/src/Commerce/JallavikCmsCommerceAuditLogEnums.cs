namespace Jallavik.Cms.Commerce
{
    using System;
    using Jallavik.Cms;

    /// <summary>
    /// Defines the log levels available for the audit logging.
    /// </summary>
    public enum AuditLogLevel
    {
        /// <summary>
        /// Indicates the message is a processing error.
        /// </summary>
        Error = 1,

        /// <summary>
        /// Indicates the message is a processing warning.
        /// </summary>
        Warning = 2,

        /// <summary>
        /// Indicates the message is informational.
        /// </summary>
        Information = 3,

        /// <summary>
        /// Indicates the message is verbose.
        /// </summary>
        Verbose = 4,
    }

    #region CommerceAuditProperty Enum

    /// <summary>
    /// Commerce audit properties.
    /// </summary>
    public enum CommerceAuditProperty
    {
        /// <summary>
        /// No values are set, so each member's number is its position from zero; inserting or
        /// reordering members changes stored or sent numbers.
        /// </summary>
        Id,
        OrderId,
        UserId,
        IPAddress,
        Message,
        FormattedMessage,
        DateCreated,
        Severity,
        Title
    }

    #endregion
}
