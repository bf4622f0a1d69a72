using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A data transfer object containing the details for a cloud command.
    /// </summary>
    [Serializable]
    [DataContract]
    public class CloudConfiguration
    {
        /// <summary>
        /// Get or set the raw arguments passed to the cloud command.
        /// </summary>
        [DataMember] 
        public string RawArguments { get; set; }
    }
}
