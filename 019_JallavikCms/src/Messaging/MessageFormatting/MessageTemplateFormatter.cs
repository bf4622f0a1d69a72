/*
 * Runs a template through every formatter that ObjectFactory supplies, feeding each formatter's
 * output into the next. Formatter order therefore decides which replacements apply first.
 */
#region Using Directives

using System.Collections.Generic;

#endregion

namespace Jallavik.Cms.Messaging.MessageFormatting
{
    /// <summary>
    /// Loads and runs the configured formatter implementations in turn
    /// </summary>
    public class MessageTemplateFormatter
    {
        #region Fields

        private List<MessageFormatter> _formatters = null;

        #endregion

        #region Constructors

        public MessageTemplateFormatter()
        {

        }

        #endregion

        /// <summary>
        /// Loaded once on first access and reused for later Format calls on this instance.
        /// </summary>
        private List<MessageFormatter> Formatters
        {
            get
            {
                if (_formatters == null)
                {
                    _formatters = ObjectFactory.GetMessageFormatters();
                }
                return _formatters;
            }
        }

        /// <summary>
        /// An empty formatter list returns the template unchanged.
        /// </summary>
        public string Format(Activity.ActivityData activityData, int languageId, string template) {
            foreach (MessageFormatter formatter in Formatters) {
                template = formatter.Format(activityData, languageId, template);
            }
            return template;
        }
    }
}
