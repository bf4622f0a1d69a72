using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// A search document vector.
    /// </summary>
    [Serializable, DataContract]
    public class DocumentVector
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public DocumentVector()
        {
            // Starts as an empty string instead of null, so ToString never returns null for a
            // default vector.
            Data = string.Empty;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="data">
        /// The data of the vector.
        /// </param>
        public DocumentVector(string data)
        {
            // No null check is made, so a vector built with null returns null from ToString.
            Data = data;
        }

        /// <summary>
        /// The verctor data.
        /// </summary>
        [DataMember]
        public string Data { get; private set; }

        /// <summary>
        /// Gets the string representation.
        /// </summary>
        /// <returns>
        /// They vevtor data.
        /// </returns>
        public override string ToString()
        {
            // Returns the raw vector data unchanged.
            return Data;
        }
    }
}
