#region Using Directives

using System;
using System.Collections.Generic;

#endregion

namespace Jallavik.Cms.Messaging.MessageFormatting {

    /// <summary>
    /// Top level class that serves as a placeholder for token values that will be used when processing
    /// message templates.
    /// </summary>
    [Serializable()]
    public class MessageTemplateData {

        #region Fields

        private Dictionary<string, string> _map = new Dictionary<string, string>();

        private Common.EkRequestInformation _requestInformation;

        #endregion

        #region Constructors

        /// <summary>
        /// Default Constructor.
        /// </summary>
        public MessageTemplateData () {
        }

        #endregion

        #region Properties

        /// <value>
        /// Map
        /// Easily map of message template keys and values.
        /// </value>
        public Dictionary<string, string> Map {
            get {
                return _map;
            }
        }

        public Common.EkRequestInformation RequestInformation {
            get {
                // Request information is fetched lazily, once per instance.
                if (_requestInformation == null) {
                    _requestInformation = ObjectFactory.GetRequestInfoProvider ().GetRequestInformation ();
                }
                return _requestInformation;
            }
        }
        #endregion

        #region Indexers

        /// <value>
        /// Current indexed value of the _map.
        /// </value>
        public virtual string this [string variable] {
            get {
                // Keys are stored lowercased, so lookups ignore case. A key with no value yields
                // an empty string, never an exception. A null key throws.
                variable = variable.ToLower ();
                string value = "";
                if (Map.ContainsKey (variable)) {
                    value = Map [variable.ToLower ()];
                }
                return value;
            }
            set {
                // Setting a key adds it or overwrites it, so assigning a key twice keeps the last
                // value.
                variable = variable.ToLower ();
                if (Map.ContainsKey (variable)) {
                    Map [variable] = value;
                }
                else {
                    Map.Add (variable, value);
                }
            }
        }
        #endregion

        /// <summary>
        /// The base class has no tokens; subclasses list theirs.
        /// </summary>
        public virtual List<string> GetTokenList () {
            return new List<string> ();
        }
    }
}
