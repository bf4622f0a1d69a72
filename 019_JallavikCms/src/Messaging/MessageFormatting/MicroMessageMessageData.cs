#region Using Directives

using System;
using System.Collections.Generic;

#endregion

namespace Jallavik.Cms.Messaging.MessageFormatting {

    /// <summary>
    /// Formatter data for templates with micro message tokens.
    /// </summary>
    [Serializable]
    public class MicroMessageMessageData: MessageTemplateData {

        #region Fields

        private MicroMessageData _microMessage;

        #endregion
        #region Constructors

        /// <summary>
        /// Default Constructor.
        /// </summary>
        public MicroMessageMessageData () { }

        /// <summary>
        /// Constructor that maps the tokens of a micro message.
        /// </summary>
        /// <param name="microMessage">MicroMessageData</param>
        public MicroMessageMessageData (MicroMessageData microMessage) {
            this.MicroMessage = microMessage;
        }

        #endregion

        #region Properties

        /// <value>
        /// MicroMessage
        /// Micro message whose values fill the template tokens.
        /// </value>
        public MicroMessageData MicroMessage {
            get {
                return this._microMessage;
            }
            set {
                this._microMessage = value;
                // Assigning the message remaps its tokens straight away.
                InitializeMap ("MicroMessage", this._microMessage);
            }
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Initialize token mappings from objects.
        /// </summary>
        /// <param name="prefix">String</param>
        /// <param name="microMessage">MicroMessageData</param>
        public void InitializeMap (string prefix, MicroMessageData microMessage) {
            // "MicroMessage" becomes "MicroMessage." so keys read "MicroMessage.Id". On null the
            // method returns early and any values mapped before are left in place.
            if (!prefix.EndsWith (".")) {
                prefix += ".";
            }
            if (microMessage == null) {
                return;
            }
            this [prefix + "Id"] = microMessage.Id.ToString ();
            this [prefix + "Message"] = microMessage.MessageText;
        }
        #endregion

        #region Overrides
        /// <summary>
        /// These tokens must track the keys written in InitializeMap; the casing may differ because
        /// matching ignores case.
        /// </summary>
        public override List<string> GetTokenList () {
            var tokenList = new List<string> {
                "@MicroMessage.Id@",
                "@MicroMessage.Message@"
            };

            return tokenList;
        }
        #endregion
    }
}
