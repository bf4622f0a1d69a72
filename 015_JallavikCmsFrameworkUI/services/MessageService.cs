using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// The user-interface texts by title, in the user's language or a given one (EkMessageHelper).
    /// </summary>
    public class MessageService : IMessageService
    {
        private static EkMessageHelper MessageHelper
        {
            get { return new EkMessageHelper(ObjectFactory.GetRequestInfoProvider().GetRequestInformation()); }
        }

        public string GetMessage(string messageTitle)
        {
            return MessageHelper.GetMessage(messageTitle);
        }

        public string GetMessageForLanguage(string messageTitle, int language)
        {
            return MessageHelper.GetMessageForLanguage(messageTitle, language);
        }
    }
}
