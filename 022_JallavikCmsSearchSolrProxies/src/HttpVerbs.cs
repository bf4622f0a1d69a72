/*
 * Names HTTP methods; UploadObject sends requests only for POST and PUT.
 */
using Jallavik.Cms.Search.Contracts.Solr;
namespace Jallavik.Cms.Search.Solr.Proxies
{
    public enum HttpVerbs
    {
        GET,
        POST,
        PUT,
        DELETE,
        HEAD
    }
}
