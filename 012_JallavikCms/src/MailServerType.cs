namespace Jallavik.Cms
{
    #region MailServerType
    /// <summary>
    /// Represents Jallavik.Cms.MailServerType
    /// </summary>
    public enum MailServerType : int
    {
        /// <summary>Storage for SMTP settings, includes POP settings</summary>
        OutboundSMTP,
        /// <summary>Storage for all bounce requests, possibly includes POP settings</summary>
        BounceCollector,
        /// <summary>SMTP server for community email notifications</summary>
        CommunityEmailNotification,
    }
    #endregion
}
