/*
 * Base for message formatters: subclasses implement Format, and ProcessTemplate hands the token
 * data and template to MessageTemplateProcessor, which replaces each mapped token.
 */
#region Using Directives


#endregion

namespace Jallavik.Cms.Messaging.MessageFormatting
{
    /// <summary>
    /// Interface for formatter implementations
    /// </summary>
    public abstract class MessageFormatter
    {
        #region Interface Methods

        public abstract string Format(Activity.ActivityData activityData, int languageId, string messageTemplate);

        #endregion

        #region Implementation

        protected virtual string ProcessTemplate(MessageTemplateData templateData, string template) {
                return MessageTemplateProcessor.Process(templateData, template);
        }
        #endregion
    }
}
