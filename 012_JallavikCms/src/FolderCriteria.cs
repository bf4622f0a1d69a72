namespace Jallavik.Cms
{
    using System;
    using System.Linq;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework;
    using System.Runtime.Serialization;

    /// <summary>
    /// Defines query criteria for returning <see cref="FolderProperties"/> from the folder methods.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Common.Criteria&lt;Jallavik.Cms.Common.FolderProperty&gt;"/>
    [Serializable]
    [DataContract]
    public class FolderCriteria : Jallavik.Cms.Common.Criteria<FolderProperty>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="FolderCriteria" /> class.
        /// </summary>
        public FolderCriteria()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FolderCriteria" /> class.
        /// </summary>
        /// <param name="orderByField">The order by field.</param>
        /// <param name="orderByDirection">The order by direction.</param>
        public FolderCriteria(
            FolderProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }

        /// <summary>
        /// If true, allows developer to return child properties 
        /// </summary>
        public bool ReturnChildProperties
        {
            // Defaults to false, so child properties come back only when a caller sets this
            // explicitly.
            get;
            set;
        }
    }
}
