/*
 * Serializable data-contract record of a link alias: target URL, type id, query string,
 * query-string action and enabled flag, all optional. Clone makes a member-wise copy. Every
 * property is a string or nullable value type, so the copy shares no mutable state with the
 * original.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class AliasDetail : ICloneable
    {
        #region Methods (1) 

        // Public Methods (1) 

        public object Clone()
        {
            return MemberwiseClone();
        }

        #endregion Methods 

        #region Properties (5)

        // Public Properties (5) 

        [DataMember]
        public string AliasTargetUrl { get; set; }

        [DataMember]
        public int? AliasTypeId { get; set; }

        [DataMember]
        public string QueryString { get; set; }

        [DataMember]
        public int? QueryStringAction { get; set; }

        [DataMember]
        public bool? Enabled { get; set; }

        #endregion Properties
    }
}
