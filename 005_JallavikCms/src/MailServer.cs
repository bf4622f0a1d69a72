/*
 * Binds the generic CRUD API to mail server records, adding no behavior of its own.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    public class MailServer : CMSGenericAPI<MailServerData, MailServerProperty>, IMailServer
    {
        public MailServer(EkRequestInformation requestInformation) : base(requestInformation) { }
    }
}
