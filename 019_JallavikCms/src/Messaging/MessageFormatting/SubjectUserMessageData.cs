#region Using Directives

using System;
using System.Collections.Generic;

#endregion

namespace Jallavik.Cms.Messaging.MessageFormatting {

    /// <summary>
    /// Container for data that needs to fill tokens in message templates.
    /// </summary>
    [Serializable]
    public class SubjectUserMessageData: MessageTemplateData {

        #region Fields
        private UserData _subjectUser;
        private string _alias;

        #endregion
        #region Constructors
        /// <summary>
        /// Default Constructor.
        /// </summary>
        public SubjectUserMessageData () {
        }
        #endregion

        #region Properties
        /// <value>
        /// _subjectUser
        /// User that is the subject of the message (if applicable)
        /// </value>
        public UserData SubjectUser {
            get {
                return _subjectUser;
            }
            set {
                _subjectUser = value;
                // Both setters remap with the current user and alias, so they can be set in either
                // order. Mapping only happens once a user is present, and an alias set before the
                // user is applied when the user arrives.
                InitializeMap ("SubjectUser", _subjectUser, _alias);
            }
        }
        /// <value>
        /// _alias
        /// Template alias text that will be filled.
        /// </value>
        public string UserAlias {
            get {
                return _alias;
            }
            set {
                _alias = value;
                InitializeMap ("SubjectUser", _subjectUser, _alias);
            }
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Initialize token mappings from objects.
        /// </summary>
        /// <param name="prefix">Token prefix that is unique to a specific object</param>
        /// <param name="user">User object containing the data to obtain the mapping</param>
        /// <param name="alias">Alias of the profile template</param>
        public void InitializeMap (string prefix, UserData user, string alias) {
            // A missing dot is added, so keys read "SubjectUser.Id". A null user maps nothing,
            // which leaves earlier values untouched.
            if (!prefix.EndsWith (".")) {
                prefix += ".";
            }
            if (user == null) {
                return;
            }
            this [prefix + "Id"] = user.Id.ToString ();
            this [prefix + "UserName"] = user.Username;
            this [prefix + "DisplayName"] = user.DisplayName;
            this [prefix + "FirstName"] = user.FirstName;
            this [prefix + "LastName"] = user.LastName;
            // A null alias is stored as null and later becomes an empty string when replaced.
            this [prefix + "TemplateAlias"] = alias;
        }
        #endregion
        #region Overrides
        public override List<string> GetTokenList () {
            var tokenList = new List<string> {
                "@SubjectUser.Id@",
                "@SubjectUser.UserName@",
                "@SubjectUser.DisplayName@",
                "@SubjectUser.FirstName@",
                "@SubjectUser.LastName@",
                "@SubjectUser.TemplateAlias@"
            };

            return tokenList;
        }
        #endregion
    }
}
