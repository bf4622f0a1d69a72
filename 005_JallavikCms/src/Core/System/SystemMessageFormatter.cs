/*
 * Formats system messages by loading the community form templates for groups and users, attaching
 * them to a SystemMessageData built from the current request, and letting the inherited template
 * processing produce the final text.
 */
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Messaging.MessageFormatting;

namespace Jallavik.Cms.Core.System
{
    public class SystemMessageFormatter : MessageFormatter
    {
        private EkRequestInformation _requestInformation;

        /// <summary>
        /// Obtained from the object factory's request-info provider on first use and reused
        /// afterwards.
        /// </summary>
        private EkRequestInformation RequestInformation
        {
            get
            {
                if (this._requestInformation == null)
                {
                    var requestInfoProvider = ObjectFactory.GetRequestInfoProvider();
                    this._requestInformation = requestInfoProvider.GetRequestInformation();
                }
                return this._requestInformation;
            }
        }

        public override string Format(Activity.ActivityData activityData, int languageId, string messageTemplate)
        {
            SystemMessageData data = new SystemMessageData(this.RequestInformation);
            var groupProfileTemplate = this.GetTemplate(EkEnumeration.TemplateType.Group, EkEnumeration.TemplateSubType.CommunityForm);
            var userProfileTemplate = this.GetTemplate(EkEnumeration.TemplateType.User, EkEnumeration.TemplateSubType.CommunityForm);

            // A missing template leaves the matching property of data as the constructor set it.
            if (groupProfileTemplate != null)
            {
                data.GroupProfileTemplate = groupProfileTemplate;
            }

            if (userProfileTemplate != null)
            {
                data.UserProfileTemplate = userProfileTemplate;
            }

            messageTemplate = this.ProcessTemplate(data, messageTemplate);

            return messageTemplate;
        }

        /// <summary>
        /// Creates a content object per call and returns the first community template of the given
        /// type whose subtype matches, or null when none does.
        /// </summary>
        private TemplateData GetTemplate(EkEnumeration.TemplateType type, EkEnumeration.TemplateSubType subType)
        {
            var content = new Jallavik.Cms.Content.EkContent(RequestInformation);
            var templateList = content.GetCommunityTemplate(type);

            foreach (var template in templateList)
            {
                if (template.SubType == subType)
                    return template;
            }

            return null;
        }
    }
}
