using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Internal only use.
    /// </summary>
    [DataContract]
    internal class RefinementOrderData
    {
        /// <summary>
        /// Gets or sets the order by.
        /// </summary>
        /// <value>
        /// The order by.
        /// </value>
        [DataMember]
        public RefinementOrder OrderBy { get; set; }

        /// <summary>
        /// Gets or sets the direction.
        /// </summary>
        /// <value>
        /// The direction.
        /// </value>
        [DataMember]
        public OrderDirection Direction { get; set; }
    }
}
