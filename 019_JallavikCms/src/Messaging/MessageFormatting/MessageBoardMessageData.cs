#region Using Directives

using System;
using System.Collections.Generic;

#endregion

namespace Jallavik.Cms.Messaging.MessageFormatting {

    /// <summary>
    /// Formatter data for templates with messageboards tokens.
    /// </summary>
    [Serializable]
    public class MessageBoardMessageData: MessageTemplateData {

        #region Fields

        private MessageBoardData _messageBoard;

        #endregion
        #region Constructors

        /// <summary>
        /// Default Constructor.
        /// </summary>
        public MessageBoardMessageData () { }

        /// <summary>
        /// Constructor that maps the tokens of a message board message.
        /// </summary>
        /// <param name="messageBoard">MessageBoardData</param>
        public MessageBoardMessageData (MessageBoardData messageBoard) {
            this.MessageBoard = messageBoard;
        }

        #endregion

        #region Properties

        /// <value>
        /// MessageBoard
        /// Message board message whose values fill the template tokens.
        /// </value>
        public MessageBoardData MessageBoard {
            get {
                return this._messageBoard;
            }
            set {
                this._messageBoard = value;
                // Every assignment remaps the tokens, so setting the property is all a caller
                // needs to do to fill the template.
                InitializeMap ("MessageBoard", this._messageBoard);
            }
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Initialize token mappings from objects.
        /// </summary>
        /// <param name="prefix">String</param>
        /// <param name="messageBoard">MessageBoardData</param>
        public void InitializeMap (string prefix, MessageBoardData messageBoard) {
            // A missing trailing dot is added, so "MessageBoard" and "MessageBoard." both yield
            // keys like "MessageBoard.ObjectId". A null board maps nothing, so keys set by an
            // earlier board stay in the map.
            if (!prefix.EndsWith (".")) {
                prefix += ".";
            }
            if (messageBoard == null) {
                return;
            }
            this [prefix + "ObjectId"] = messageBoard.ObjectId.ToString ();
            // The enum is written as its integer value, not its name, so templates see a number.
            this [prefix + "ObjectType"] = ((int) messageBoard.ObjectType).ToString ();
            this [prefix + "Message"] = messageBoard.MessageText;
        }
        #endregion

        #region Overrides
        /// <summary>
        /// These token names must match the keys written by InitializeMap; the indexer lowercases
        /// keys, and replacement ignores case.
        /// </summary>
        public override List<string> GetTokenList () {
            var tokenList = new List<string> {
                "@MessageBoard.ObjectId@",
                "@MessageBoard.ObjectType@",
                "@MessageBoard.Message@"
            };

            return tokenList;
        }
        #endregion
    }
}
