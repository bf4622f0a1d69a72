/*
 * Numbers mail server fields from 0 to 12 in declaration order, so a member inserted before the
 * passwords would shift their values.
 */
namespace Jallavik.Cms
{
    #region MailServerProperty
    /// <summary>
    /// Represents Jallavik.Cms.MailServerProperty
    /// </summary>
    public enum MailServerProperty : int
    {
        Id,
        Name,
        POPServer,
        POPUsername,
        POPPort,
        POPSSL,
        SMTPServer,
        SMTPUsername,
        SMTPPort,
        SMTPSSL,
        Type,
        POPPassword,
        SMTPPassword,
    }
    #endregion
}
