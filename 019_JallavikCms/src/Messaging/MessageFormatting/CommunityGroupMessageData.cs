/*
 * Exposes a community group to message templates. Each assignment of CommunityGroup writes the
 * group's id, its name and a link path into the base template map under "CommunityGroup.", and
 * GetTokenList lists the matching placeholders. Building the link queries the alias settings and
 * alias managers for the current request, so every non-null assignment performs those lookups.
 */
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;


namespace Jallavik.Cms.Messaging.MessageFormatting
{
    [Serializable]
    public class CommunityGroupMessageData : MessageTemplateData
    {
        private CommunityGroupData _communityGroup;

        public CommunityGroupMessageData()
        {
        }

        public CommunityGroupMessageData(CommunityGroupData communityGroup)
        {
            CommunityGroup = communityGroup;
        }

        public CommunityGroupData CommunityGroup
        {
            get
            {
                return _communityGroup;
            }

            set
            {
                _communityGroup = value;
                this.InitializeMap("CommunityGroup", _communityGroup);
            }
        }

        /// <summary>
        /// A prefix without a trailing dot gains one. A null group writes and removes nothing, and
        /// no alias lookup is made.
        /// </summary>
        public void InitializeMap(string prefix, CommunityGroupData communityGroup)
        {
            if (!prefix.EndsWith("."))
            {
                prefix += ".";
            }
            if (communityGroup == null)
            {
                return;
            }


            this[prefix + "Id"] = communityGroup.GroupId.ToString();
            this[prefix + "Name"] = communityGroup.Name;

            string alias = "";
            // The alias is looked up only when both site aliasing and user aliasing are enabled.
            // Otherwise, or when the lookup returns null or an empty alias, alias stays empty.
            var aliasSettings = ObjectFactory.GetAliasSettingsManager(RequestInformation).Get();

            if (aliasSettings.IsAliasingEnabled && aliasSettings.IsUserAliasingEnabled)
            {
                var groupAlias = ObjectFactory.GetAliasManager(RequestInformation).GetAlias(communityGroup.GroupId, 0, EkEnumeration.TargetType.CommunityGroup);
                if (groupAlias != null && !String.IsNullOrEmpty(groupAlias.Alias))
                {
                    alias = groupAlias.Alias;
                }
            }

            // With SitePath "/site/" and alias "groups/team" the key holds "/site/groups/team";
            // without an alias it holds just "/site/".
            this[prefix + "TemplateAlias"] = RequestInformation.SitePath + alias;


        }

        public override List<string> GetTokenList()
        {
            List<string> tokenList = new List<string>();
            tokenList.AddRange(new string[]
            {   
                "@CommunityGroup.Id@",
                "@CommunityGroup.Name@",
                "@CommunityGroup.TemplateAlias@"
            });

            return tokenList;
        }
    }
}
