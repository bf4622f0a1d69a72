using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Organization
{
    /// <summary>
    /// Defines the n criteria that a menu must meet to be returned from a request.
    /// </summary>
    [DataContract()]
    [Serializable]
    public class MenuCriteria : Criteria<MenuProperty>
    {
        /// <summary>
        /// The ordering-free constructor leaves sorting to the base Criteria defaults.
        /// </summary>
        public MenuCriteria()
            : base()
        {
        }

        /// <summary>
        /// Sorts results by orderByField in orderByDirection.
        /// </summary>
        public MenuCriteria(MenuProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }
}
