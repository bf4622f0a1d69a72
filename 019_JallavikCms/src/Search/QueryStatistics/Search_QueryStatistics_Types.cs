/*
 * Plain data classes that carry search statistics as JSON through Json.NET. A SearchStatistics
 * record nests the query (SearchQueryInfo), the result summary (SearchResultInfo with its
 * PageInfo), the selected item, the selecting user and a culture. Most classes are opt-in, so only
 * members tagged JsonProperty are written, and some tags rename keys. Constructors replace nulls
 * with empty strings, zeros or fresh child objects; members they leave unset stay null.
 */
using System;
using System.Collections.Generic;
using System.Web.Http;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Newtonsoft.Json;

namespace Jallavik.Cms.Search.QueryStatistics
{
    /// <summary>
    /// Represents source of what was searched. Allows searching of multiple content types.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class ContentSourceData
    {
        /// <summary>
        /// Starts Name as an empty string, while the other constructor stores whatever it is given,
        /// null included.
        /// </summary>
        public ContentSourceData()
        {
            this.Name = string.Empty;
        }

        public ContentSourceData(string name)
        {
            this.Name = name;
        }

        [JsonProperty()]
        public string Name { get; set; }
    }

    /// <summary>
    /// Search language data for search query
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class CultureInfo
    {
        /// <summary>
        /// 1033 is the Windows locale identifier for en-US, so both defaults name the same
        /// language; setting one does not update the other.
        /// </summary>
        public CultureInfo()
        {
            this.LanguageId = 1033;
            this.Culture = "en-US";
        }

        [JsonProperty()]
        public int LanguageId { get; set; }

        [JsonProperty()]
        public string Culture { get; set; }
    }

    /// <summary>
    /// Represents an JsonException error
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class JsonException
    {
        public JsonException()
        {
            this.Message = string.Empty;
            this.InnerMessage = string.Empty;
        }

        /// <summary>
        /// The keys are the lowercase "message" and "innerMessage". Newtonsoft.Json, imported
        /// above, has its own JsonException; inside this namespace the name resolves to this class.
        /// </summary>
        [JsonProperty("message")]
        public string Message { get; set; }

        [JsonProperty("innerMessage")]
        public string InnerMessage { get; set; }
    }

    /// <summary>
    /// Has no JsonObject attribute, so Json.NET uses its default opt-out mode and writes every
    /// public property; all four carry JsonProperty anyway, so the output matches the opt-in
    /// classes.
    /// </summary>
    public class PageInfo
    {
        public PageInfo()
        {
            // Sets all four counters to 0 in one chained assignment, the same values the Int64
            // properties would hold without it.
            this.NumberOfPages = this.PageStartOffset = this.PageSize = this.CurrentPageIndex = 0;
        }

        [JsonProperty()]
        public Int64 CurrentPageIndex { get; set; }

        [JsonProperty()]
        public Int64 PageSize { get; set; }

        [JsonProperty()]
        public Int64 NumberOfPages { get; set; }

        [JsonProperty()]
        public Int64 PageStartOffset { get; set; }
    }

    /// <summary>
    /// Represents an PublishStatisticsException error
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class PublishStatisticsException : Exception
    {
        /// <summary>
        /// The base Exception receives the raw message, while the hiding Message property below
        /// gets the prefixed text.
        /// </summary>
        public PublishStatisticsException(string message) : base(message)
        {
            this.Message = "MSSearchStatsPublisher Service Exception - " + message;
        }

        /// <summary>
        /// Declared with new, this hides Exception.Message instead of overriding it. Code holding
        /// the object as PublishStatisticsException reads the prefixed text, but code holding it as
        /// Exception, such as a catch (Exception) block, reads the unprefixed base message.
        /// </summary>
        public new string Message { get; set; }
    }

    /// <summary>
    /// Represents an PublishStatusResponse response
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class PublishStatusResponse
    {
        public PublishStatusResponse()
        {
            this.Status = string.Empty;
            this.Code = 0;
        }

        [JsonProperty()]
        public string Status { get; set; }

        [JsonProperty()]
        public int Code { get; set; }
    }

    /// <summary>
    /// Search language data for a search query
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SearchLanguageData
    {
        /// <summary>
        /// Same defaults as CultureInfo, but the culture string is named QueryCulture, so the two
        /// classes produce different JSON keys.
        /// </summary>
        public SearchLanguageData()
        {
            this.LanguageId = 1033;
            this.QueryCulture = "en-US";
        }

        [JsonProperty()]
        public int LanguageId { get; set; }

        [JsonProperty()]
        public string QueryCulture { get; set; }
    }

    /// <summary>
    /// Represents paging information of a search
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SearchPageInfo
    {
        /// <summary>
        /// Every counter starts at 0. Nothing here derives StartCount, EndCount or the page counts
        /// from ResultCount, so callers must set them consistently.
        /// </summary>
        public SearchPageInfo()
        {
            this.ResultCount = 0;
            this.PageCount = 0;
            this.CurrentPageIndex = 0;
            this.ResultsPerPage = 0;
            this.EndCount = 0;
            this.StartCount = 0;
            this.NumberOfPages = 0;
        }

        [JsonProperty()]
        public int ResultCount { get; set; }

        [JsonProperty()]
        public int PageCount { get; set; }

        [JsonProperty()]
        public int CurrentPageIndex { get; set; }

        [JsonProperty()]
        public int ResultsPerPage { get; set; }

        [JsonProperty()]
        public int EndCount { get; set; }

        [JsonProperty()]
        public int StartCount { get; set; }

        [JsonProperty()]
        public int NumberOfPages { get; set; }
    }

    /// <summary>
    /// Represents the data of a search query
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SearchQueryData
    {
        /// <summary>
        /// Unlike SearchQueryInfo, this record nests a SearchPageInfo, created here so that the
        /// paging object is not null after construction.
        /// </summary>
        public SearchQueryData()
        {
            this.SearchType = SearchType.None;
            this.QueryText = string.Empty;
            this.WithoutWords = string.Empty;
            this.WithAllWords = string.Empty;
            this.ExactPhrase = string.Empty;
            this.WithAnyWord = string.Empty;
            this.SearchPageInfo = new SearchPageInfo();
        }

        [JsonProperty()]
        public SearchType SearchType { get; set; }

        [JsonProperty()]
        public string QueryText { get; set; }

        [JsonProperty()]
        public string WithoutWords { get; set; }

        [JsonProperty()]
        public string WithAllWords { get; set; }

        [JsonProperty()]
        public string ExactPhrase { get; set; }

        [JsonProperty()]
        public string WithAnyWord { get; set; }

        [JsonProperty()]
        public SearchPageInfo SearchPageInfo { get; set; }
    }

    /// <summary>
    /// Represents the query of a search
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SearchQueryInfo
    {
        /// <summary>
        /// Text members start empty, but RequestedResultOffset and RequestedResultSetSize keep
        /// their Int64 default of 0, and QueryId and SessionID stay null until assigned.
        /// </summary>
        public SearchQueryInfo()
        {
            this.SearchType = SearchType.None;
            this.QueryText = string.Empty;
            this.WithoutWords = string.Empty;
            this.WithAllWords = string.Empty;
            this.ExactPhrase = string.Empty;
            this.WithAnyWord = string.Empty;
        }

        [JsonProperty()]
        public SearchType SearchType { get; set; }

        [JsonProperty()]
        public string QueryText { get; set; }

        [JsonProperty()]
        public string WithoutWords { get; set; }

        [JsonProperty()]
        public string WithAllWords { get; set; }

        [JsonProperty()]
        public string ExactPhrase { get; set; }

        [JsonProperty()]
        public string WithAnyWord { get; set; }

        [JsonProperty()]
        public Int64 RequestedResultOffset { get; set; }

        [JsonProperty()]
        public Int64 RequestedResultSetSize { get; set; }

		[JsonProperty()]
		public string QueryId { get; set; }

        [JsonProperty()]
        public string SessionID { get; set; }
    }

    /// <summary>
    /// Represents the result summary of a search
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SearchResultInfo
    {
        /// <summary>
        /// Counts start at 0 and ResultsPageInfo gets a fresh PageInfo, so the nested paging object
        /// is present in the JSON.
        /// </summary>
        public SearchResultInfo()
        {
            this.SuggestedResultCount = 0;
            this.TotalHits = 0;
            this.ResultsPageInfo = new PageInfo();
        }

        [JsonProperty()]
        public Int64 SuggestedResultCount { get; set; }

        [JsonProperty()]
        public Int64 TotalHits { get; set; }

        [JsonProperty()]
        public PageInfo ResultsPageInfo { get; set; }
    }

    /// <summary>
    /// Represents an user selected search item
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SearchResultItem
    {
        /// <summary>
        /// SiteId starts at -1, not 0 like Id and Rank. ResultItemType starts as SearchResult, and
        /// CultureInfo as a new en-US instance.
        /// </summary>
        public SearchResultItem()
        {
            this.Url = string.Empty;
            this.RelativeUrl = string.Empty;
            this.Title = string.Empty;
            this.Id = 0;
            this.SiteId = -1;
            this.Rank = 0;
            this.ResultItemType = ResultItemType.SearchResult;
            this.CultureInfo = new CultureInfo();
        }

        [JsonProperty()]
        public string Url { get; set; }

        /// <summary>
        /// The value is written under the key "RelativeQuicklink", not "RelativeUrl", so JSON
        /// readers must use that key.
        /// </summary>
        [JsonProperty("RelativeQuicklink")]
        public string RelativeUrl { get; set; }

        [JsonProperty()]
        public string Title { get; set; }

        [JsonProperty()]
        public Int64 Id { get; set; }

        [JsonProperty("CultureInfo ")]
        public CultureInfo CultureInfo { get; set; }

        [JsonProperty()]
        public Int64 SiteId { get; set; }

        [JsonProperty()]
        public Int64 Rank { get; set; }

        [JsonProperty()]
        public ResultItemType ResultItemType { get; set; }
    }

    /// <summary>
    /// Main Representation for Search Query, Q/A stats
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SearchStatistics
    {
        /// <summary>
        /// TimeOfSelection is stamped with the UTC time at construction, so it records build time
        /// unless reassigned. UnselectedResultItems and ContentSourceData are not created here and
        /// stay null, which Json.NET writes as null under default settings.
        /// </summary>
        public SearchStatistics()
        {
            this.Action = string.Empty;
            this.SelectionSourceUrl = string.Empty;
            this.TimeOfSelection = DateTime.UtcNow;
            this.QueryInfo = new SearchQueryInfo();
            this.ResultInfo = new SearchResultInfo();
            this.ResultItem = new SearchResultItem();
            this.UserWhoSelected = new SearchUserInfo();
            this.CultureInfo = new CultureInfo();
        }

        [JsonProperty("action")]
        public string Action { get; set; }

        [JsonProperty("CultureInfo ")]
        public CultureInfo CultureInfo { get; set; }

        [JsonProperty()]
        public SearchQueryInfo QueryInfo { get; set; }

        [JsonProperty()]
        public SearchResultInfo ResultInfo { get; set; }

        [JsonProperty()]
        public SearchResultItem ResultItem { get; set; }

        /// <summary>
        /// Callers must create this list before adding items, because the constructor leaves it
        /// null.
        /// </summary>
        [JsonProperty()]
        public List<SearchResultItem> UnselectedResultItems { get; set; }

        [JsonProperty()]
        public SearchUserInfo UserWhoSelected { get; set; }

        [JsonProperty()]
        public ContentSourceData ContentSourceData { get; set; }

        [JsonProperty()]
        public DateTime TimeOfSelection { get; set; }

        [JsonProperty()]
        public string SelectionSourceUrl { get; set; }
    }

    /// <summary>
    /// Represents a search user info
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SearchUserData
    {
        /// <summary>
        /// Same members and defaults as SearchUserInfo, but SearchStatistics.UserWhoSelected is
        /// typed SearchUserInfo, so an instance of this class cannot be assigned there.
        /// </summary>
        public SearchUserData()
        {
            this.Id = 0;
            this.UserName = string.Empty;
        }

        public SearchUserData(long id, string name)
        {
            this.Id = id;
            this.UserName = name;
        }

        [JsonProperty()]
        public long Id { get; set; }

        [JsonProperty()]
        public string UserName { get; set; }
    }

    /// <summary>
    /// Represents a search user info
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SearchUserInfo
    {
        /// <summary>
        /// Id 0 and an empty UserName are the values every new SearchStatistics starts with for
        /// UserWhoSelected.
        /// </summary>
        public SearchUserInfo()
        {
            this.Id = 0;
            this.UserName = string.Empty;
        }

        public SearchUserInfo(long id, string name)
        {
            this.Id = id;
            this.UserName = name;
        }

        [JsonProperty()]
        public long Id { get; set; }

        [JsonProperty()]
        public string UserName { get; set; }
    }
}
