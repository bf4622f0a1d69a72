using System;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings;

namespace Jallavik.Cms.Settings.DxH
{
	/// <summary>
    /// This class is an object translation of the database record that links a Visitor/User to a connection of a DXH connector
    /// </summary>
    [Serializable]
    public class DxHUserConnectionData : CmsData<DxHUserConnectionData>
    {
        /// <summary>
        /// The Id of this DxHUserConnection record in the database
        /// </summary>
        public override long Id { get; set; }

        /// <summary>
        /// The unique ID representing what Visitor/User in Jallavik CMS this 
        /// DxHUserConnection belongs to
        /// </summary>
        public string VisitorId { get; set; }

        /// <summary>
        /// The given name of a connector from a successfully deployed external
        /// DXH Adapter within the given DXH Service Console application
        /// </summary>
        public string ConnectorName { get; set; }

        /// <summary>
        /// The name of a connection of the above Connector/Adapter that's associated by name
        /// to the XML configuration file that was deployed with a given adapter.
        /// </summary>
        /// <seealso cref="Jallavik.Cms.Settings.DxH.DxHUserConnectionData.ConnectorObjectName"/>
        public string ConnectionName { get; set; }

        /// <summary>
        /// The name of a ConnectorObject within a connection/Connector that correlates to an object 
        /// within the external system the Adapter/Connection/Connector is connecting/communicating to.
        /// </summary>
        public string ConnectorObjectName { get; set; }

        /// <summary>
        /// The unique ID that links (within the external system) the given ExternalUserKey's login to the associated DxHUserConnection
        /// </summary>
        public string ExternalUserKey { get; set; }
    }
}
