/*
 * Exposes a user, together with a separately supplied alias, to message templates under the
 * "DirectObjectUser." prefix. It writes the user's id, user name, display name, first name, last
 * name and the alias into the base template map. Unlike its sibling classes it has no constructor
 * that takes data, so both values are set through properties.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Messaging.MessageFormatting
{
    [Serializable]
    public class DirectObjectUserMessageData : MessageTemplateData
    {
        private UserData _directObjectUser;
        private string _alias;

        public DirectObjectUserMessageData()
        {
        }

        public UserData DirectObjectUser
        {
            get
            {
                return _directObjectUser;
            }

            set
            {
                _directObjectUser = value;
                // Each setter rebuilds the map from the current user and alias, so the order does
                // not matter. Setting UserAlias first writes nothing while the user is null, and
                // the later user assignment then writes the alias as well.
                this.InitializeMap("DirectObjectUser", _directObjectUser, _alias);
            }
        }

        public string UserAlias
        {
            get
            {
                return _alias;
            }

            set
            {
                _alias = value;
                // Changing the alias after the user has been set rewrites every key, not only
                // TemplateAlias.
                this.InitializeMap("DirectObjectUser", _directObjectUser, _alias);
            }
        }

        public void InitializeMap(string prefix, UserData user, string alias)
        {
            if (!prefix.EndsWith("."))
            {
                prefix += ".";
            }
            // A null user writes and removes nothing, even when an alias is already set.
            if (user == null)
            {
                return;
            }

            this[prefix + "Id"] = user.Id.ToString();
            this[prefix + "UserName"] = user.Username;
            this[prefix + "DisplayName"] = user.DisplayName;
            this[prefix + "FirstName"] = user.FirstName;
            this[prefix + "LastName"] = user.LastName;
            this[prefix + "TemplateAlias"] = alias;
        }

        public override List<string> GetTokenList()
        {
            List<string> tokenList = new List<string>();
            tokenList.AddRange(new string[]
            {   
                "@DirectObjectUser.Id@",
                "@DirectObjectUser.UserName@",
                "@DirectObjectUser.DisplayName@",
                "@DirectObjectUser.FirstName@",
                "@DirectObjectUser.LastName@",
                "@DirectObjectUser.TemplateAlias@"
            });

            return tokenList;
        }
    }
}
