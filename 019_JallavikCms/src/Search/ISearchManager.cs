/*
 * WCF contract for running searches: it takes either advanced or keyword criteria and returns
 * SearchResponseData. Each Search overload has its own Action and Name because WCF needs a unique
 * operation name for each overload.
 */
namespace Jallavik.Cms.Search
{
    using System.ServiceModel;
	using Jallavik.Cms.Search.Expressions;
	
	/// <summary>
	/// Registers the permission and expression subclasses so the data contract serializer can carry
	/// these derived types in requests and responses.
	/// </summary>
	[ServiceContract]
    [ServiceKnownType(typeof(CurrentUserPermission))]
    [ServiceKnownType(typeof(ManualUserPermission))]
    [ServiceKnownType(typeof(AdministratorPermission))]
	[ServiceKnownType(typeof(DefaultScopeExpression))]
    [ServiceKnownType(typeof(RankPropertyExpression))]
    public interface ISearchManager : ICmsObject
    {
		/// <summary>
		/// Full text search
		/// </summary>
		[OperationContract(Action = "SearchAdvancedCriteria", Name = "SearchAdvancedCriteria")]
		SearchResponseData Search(AdvancedSearchCriteria criteria);

		/// <summary>
		/// Keyword search based on your configured Continuous Crawl Profile
		/// </summary>
        [OperationContract(Action = "SearchKeywordCriteria", Name = "SearchKeywordCriteria")]
        SearchResponseData Search(KeywordSearchCriteria criteria);
    }
}
