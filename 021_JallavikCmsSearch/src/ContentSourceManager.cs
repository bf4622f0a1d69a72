/*
 * Lists the content sources configured on a search server as SourceData items. Get loads the
 * search server settings through the lazy Settings property. If they are present and not the Empty
 * marker, it opens an admin service client and sends one GetAllContentSources request built from
 * the server URL and the content and query service ids. It then maps each returned Catalog through
 * GetSourceData. The client is closed in a finally block even if the call throws, and missing
 * settings or a null response yield an empty list rather than null.
 */
namespace Jallavik.Cms.Search{using System.Collections.Generic;using Jallavik.Cms.Search.Proxies.ConfigureSearchServerService;public class ContentSourceManager{private SearchServerSettingsData _settings;private IRequestInfoProvider _requestInfoProvider;public ContentSourceManager(){}
/// <summary>
/// Only a non-null result is cached; if GetItem returns null, every later access asks a new manager
/// again.
/// </summary>
private SearchServerSettingsData Settings{get{if(this._settings==null){var requestInfo=this.RequestInfoProvider.GetRequestInformation();var manager=new SearchServerSettingsManager();this._settings=manager.GetItem();}return _settings;}}
private IRequestInfoProvider RequestInfoProvider{get{if(this._requestInfoProvider==null){this._requestInfoProvider=ObjectFactory.GetRequestInfoProvider();}return _requestInfoProvider;}}
/// <summary>
/// GetSourceData copies start addresses into a fresh list, which is empty when the catalog has
/// none. It maps SharePoint to Cms, FileShare to File and any other type to Other.
/// </summary>
public List<SourceData>Get(){var sources=new List<SourceData>();IConfigureSearchServer client=null;try{if(this.Settings!=null&&this.Settings!=SearchServerSettingsData.Empty){client=ConfigureSearchServerServiceFactory.Create(this.Settings.SearchServerAdminService);var request=new GetAllContentSourcesRequest();request.SearchServer=new SearchServiceApplication();request.SearchServer.SearchServerUrl=this.Settings.SearchServer;request.SearchServer.ContentServiceApplicationId=this.Settings.ContentServiceId;request.SearchServer.QueryServiceApplicationId=this.Settings.QueryServiceId;var response=client.GetAllContentSources(request);if(response!=null&&response.ContentSources!=null){foreach(var catalog in response.ContentSources){sources.Add(GetSourceData(catalog));}return sources;}}}finally{if(client!=null){ConfigureSearchServerServiceFactory.Close(client);}}return sources;}private static SourceData GetSourceData(Catalog catalog){var source=new SourceData();source.Name=catalog.Name;source.StartAddresses=new List<string>();if(catalog.StartAddresses!=null){foreach(var startAddress in catalog.StartAddresses){source.StartAddresses.Add(startAddress);}}switch(catalog.Type){case ContentSourceType.Web:source.Type=SourceDataType.Web;break;case ContentSourceType.SharePoint:source.Type=SourceDataType.Cms;break;case ContentSourceType.FileShare:source.Type=SourceDataType.File;break;default:source.Type=SourceDataType.Other;break;}return source;}}}
