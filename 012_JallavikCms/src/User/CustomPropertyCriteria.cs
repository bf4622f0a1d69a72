using Jallavik.Cms.Common;
using System;
using System.Data.Common;
using System.Xml.Serialization;

namespace Jallavik.Cms.User
{
    /// <summary>
    /// Represents values used to select user custom properties from the data source.
    /// </summary>
    [Serializable]
    public class CustomPropertyCriteria : Criteria<UserCustomProperty>
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the CustomPropertyCriteria class.
        /// </summary>
        public CustomPropertyCriteria()
        { }

        #endregion
    }
}
