using System.ServiceModel;
using System.ServiceModel.Configuration;
using System.ServiceModel.Description;
using Jallavik.Cms.Instrumentation;
using System.ServiceModel.Syndication;
using Jallavik.Cms.Search.MSCommon;
using Jallavik.Cms.Search.Proxies.QueryService;
using Jallavik.Cms.Search.Solr.Proxies;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Generic Interface for Query Service Client
    /// </summary>
    internal interface IQueryServiceClient : IQueryService
    {
        /// <summary>
        /// Closes this instance.
        /// </summary>
        void Close();
    }
}
