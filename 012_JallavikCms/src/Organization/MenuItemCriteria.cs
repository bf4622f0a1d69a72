using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Organization
{
    /// <summary>
    /// Defines the n criteria that a menu item must meet to be returned from a request.
    /// </summary>
    [DataContract()]
    [Serializable]
    public class MenuItemCriteria : Criteria<MenuItemProperty>
    {
        /// <summary>
        /// The ordering-free constructor leaves sorting to the base Criteria defaults.
        /// </summary>
        public MenuItemCriteria()
            : base()
        {
        }

        /// <summary>
        /// Sorts menu item results by orderByField in orderByDirection.
        /// </summary>
        public MenuItemCriteria(MenuItemProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }    
    }
}
