/*
 * Holds a credit card type record with its id, name, acceptance flag, image string and pattern
 * string, plus the criteria type that orders card type lookups. The class does no checking of its
 * own; all values are plain stored fields.
 */
using Jallavik.Cms.Common;
using System;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Class to represet search criteria for Credit Card plugins.
    /// </summary>
    [Serializable]
    [DataContract]
    public class CreditCardTypeCriteria : Jallavik.Cms.Common.Criteria<CreditCardTypeProperty>
    {
        /// <summary>
        /// Defaults the ordering to Id ascending.
        /// </summary>
        public CreditCardTypeCriteria() : this(CreditCardTypeProperty.Id, EkEnumeration.OrderByDirection.Ascending) { }
                
        public CreditCardTypeCriteria(CreditCardTypeProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }

    [Serializable]
    public class CreditCardTypeData
    {
        #region internals

        private long _ccid;
        /// <summary>
        /// String fields start empty, so the getters return "" rather than null until a caller
        /// assigns null.
        /// </summary>
        private string _name = "";
        private Boolean _accepted;
        private string _img = "";
        private string _jsregex = "";

        #endregion

        #region Methods

        public CreditCardTypeData() { }

        #endregion

        #region Accessors

        public long Id
        {
            get { return (this._ccid); }
            set { this._ccid = value; }
        }

        public string Name
        {
            get { return (this._name); }
            set { this._name = value; }
        }

        public Boolean IsAccepted
        {
            get { return (this._accepted); }
            set { this._accepted = value; }
        }

        public string Image
        {
            get { return (this._img); }
            set { this._img = value; }
        }

        public string Regex
        {
            // Returns the pattern as stored text; nothing here compiles or tests it.
            get { return (this._jsregex); }
            set { this._jsregex = value; }
        }

        #endregion
    }
}
