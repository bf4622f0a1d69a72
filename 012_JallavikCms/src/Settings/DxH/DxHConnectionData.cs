using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.DxH
{
	/// <summary>
    /// This class houses information pertinent to a connection made a given adapter/connector
	/// <example>DXHWordPressAdapter has a connection named LocalWordPress</example>
	/// <example>DXHDynamicsAdapter has a connection named DynamicsLocal</example>
    /// </summary>
    [Serializable]
    public class DxHConnectionData : CmsData<DxHConnectionData>
    {
        /// <summary>
        /// The Connection Id consumed for WCF calls and database I/O
        /// </summary>
        public override long Id 
        { 
            // Id has no default beyond 0, which is the value of an unsaved connection.
            get; 
            set; 
        }

        /// <summary>
        /// The name (aka GUID) of the assembly Adapter that will consume the connection
        /// </summary>
        public string AdapterName 
        { 
            get; 
            set; 
        }

        /// <summary>
        /// The name of the connection as listed within the XML
        /// </summary>
        public string ConnectionName 
        { 
            get; 
            set; 
        }

        /// <summary>
        /// The dynamically generated URI based off of the connection parameters provided within the XML that are unique to a running application hosting the given Adapter/Connector
        /// </summary>
        public string EndPoint 
        { 
            get; 
            set; 
        }

        /// <summary>
        /// This field represents the date this item was created
        /// </summary>
        public DateTime CreateDate 
        { 
            get; 
            set; 
        }

        /// <summary>
        /// This field represents the date this item was modified on
        /// </summary>
        public DateTime ModifiedDate 
        { 
            get; 
            set; 
        }

        /// <summary>
        /// This list holds all of the supported object definitions looked up from an adapter using the GetSupportedObjectDefinitions Service Operation
        /// </summary>
        public List<string> SupportedObjectDefinitionIdList 
        { 
            // The list is not created here, so it is null until it is assigned.
            get; 
            set; 
        }
    }
}
