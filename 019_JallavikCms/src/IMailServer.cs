namespace Jallavik.Cms
{
    /// <summary>
    /// The mail server API: the mail servers the CMS sends through.
    /// </summary>
    public interface IMailServer : IBaseCMSAPI<MailServerData, MailServerProperty>, ICmsObject
    {
    }
}
