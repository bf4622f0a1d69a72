namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Represents diagnostics service client.
    /// </summary>
    [Serializable]
    [DataContract]
    public class SyncDiagnosticsServiceClient
    {
        /// <summary>
        /// Gets or sets the client id.
        /// </summary>
        /// <value>
        /// The client id.
        /// </value>
        [DataMember]
        public Guid ClientId { get; set; }

        /// <summary>
        /// Gets or sets the name of the server.
        /// </summary>
        /// <value>
        /// The name of the server.
        /// </value>
        [DataMember]
        public string ServerName { get; set; }
    }
}
