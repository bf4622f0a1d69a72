/*
 * Looks up message text by title, with an overload that takes a language id.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface IMessageService
    {
        string GetMessage(string messageTitle);
        string GetMessageForLanguage(string messageTitle, int language);
    }
}
