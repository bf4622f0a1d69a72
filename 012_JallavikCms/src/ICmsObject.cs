/*
 * Declares the WCF contract shared by CMS API objects: a RequestInformation property whose getter
 * and setter are both operations, injected by Unity under the name "ICmsObjectRequestInformation".
 */
using System.ServiceModel;
using Jallavik.Cms.Common;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms
{
    [ServiceContract()]
    public interface ICmsObject
    {
        /// <summary>
        ///  Gets the Jallavik.Cms.Common.EkRequestInformation object.
        /// </summary>
        /// <value>Jallavik.Cms.Common.EkRequestInformation</value>
        [Dependency("ICmsObjectRequestInformation")]
        EkRequestInformation RequestInformation
        {
            [OperationContract()]
            get;
            [OperationContract()]
            set;
        }
    }
}
