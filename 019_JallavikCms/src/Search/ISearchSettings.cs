using System;
using System.ServiceModel;
using System.Xml.Serialization;

using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.PageBuilder;


namespace Jallavik.Cms.Search
{
	/// <summary>
	/// Service contract that provide methods for working with SearchSettingsData
	/// </summary>
	[ServiceContract]
    [ServiceKnownType(typeof(SearchSettingsData))]
    [ServiceKnownType(typeof(CrawlFilter))]
	public interface ISearchSettings : ICmsObject
	{
		/// <summary>
		/// Gets the SearchSettingsData.
		/// </summary>
		/// <returns>The SearchSettingsData model.</returns>
		[OperationContract(Action = "GetItem")]
		SearchSettingsData GetItem();
	}
}
