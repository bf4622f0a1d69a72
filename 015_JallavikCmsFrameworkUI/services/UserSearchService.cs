using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Compatibility;
using Jallavik.Cms.Search.Expressions;
using SearchForType = Jallavik.Cms.WebSearch.SearchData.SearchForType;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// The people search of the user search views: a community search (013's CommunitySearch, as
    /// 031's SearchConverter asks the search manager for users) of the site's users. The filters are
    /// user properties by their names in the search data (031's PropertyMappings.UserSearchPropertyMap,
    /// the names 013's CommunitySearch searches by), the first three those a directory lists by.
    /// </summary>
    public class UserSearchService : IUserSearchService
    {
        private static readonly string[][] Filters =
        {
            new[] { "docauthor", "First Name" },
            new[] { "doclastauthor", "Last Name" },
            new[] { "docsubject", "Display Name" },
            new[] { "docappname", "Email" },
            new[] { "dockeywords", "Tags" }
        };

        public List<UserPropertyFilter> GetAvailableFilters()
        {
            return Filters.Select(filter => new UserPropertyFilter { Name = filter[0], Label = filter[1] }).ToList();
        }

        public List<UserPropertyFilter> GetDirectorySearchFilters()
        {
            return GetAvailableFilters().Take(3).ToList();
        }

        /// <summary>
        /// The users that the text finds; no text finds no one.
        /// </summary>
        public List<UserSearchResultData> BasicSearch(UserSearchModel model)
        {
            return Search(model, SearchRequests.Text(model.QueryText, model.AdvancedQueryText), null, null);
        }

        /// <summary>
        /// All users, or those whose name (first, last or display name, as the directory lists them)
        /// begins with the model's letter, in the order of that name.
        /// </summary>
        public List<UserSearchResultData> DirectorySearch(UserSearchModel model)
        {
            string name = Filters[(int)model.DirectorySearchType][0];
            Expression letter = model.DirectorySearchLetter == char.MinValue ? null : Property(name).Contains(model.DirectorySearchLetter + "*");
            return Search(model, SearchRequests.Text(model.AdvancedQueryText), letter, name);
        }

        /// <summary>
        /// The users whose properties hold each selected filter's value; no value finds no one.
        /// </summary>
        public List<UserSearchResultData> AdvancedSearch(UserSearchModel model)
        {
            Expression filters = Expression.And((model.SelectedFilters ?? new List<UserPropertyFilter>())
                .Where(filter => !string.IsNullOrEmpty(filter.Value))
                .Select(filter => Property(filter.Name).Contains(filter.Value)));
            return Search(model, SearchRequests.Text(model.AdvancedQueryText), filters, null);
        }

        private static StringPropertyExpression Property(string name)
        {
            PropertyExpression property;
            return PropertyMappings.UserSearchPropertyMap.TryGetValue(name, out property) ? (StringPropertyExpression)property : PropertyExpression.CreateStringProperty(name);
        }

        /// <summary>
        /// A search of users (not groups, which a community search finds too) by text, restriction
        /// or both; with a directory's name and no order of the model's, in the order of that name.
        /// </summary>
        private static List<UserSearchResultData> Search(UserSearchModel model, string text, Expression restriction, string directoryName)
        {
            if (text.Length == 0 && restriction == null && directoryName == null)
            {
                SearchRequests.Clear(model, model.PageInfo);
                return new List<UserSearchResultData>();
            }

            var request = SearchRequests.Request(text, model.PageInfo, model.OrderBy, SearchForType.User);
            if (directoryName != null && model.OrderBy == null)
            {
                request.CustomOrderBy = directoryName;
                request.OrderDirection = "ASC";
            }

            var users = SearchContentProperty.ContentType.EqualTo(201);
            var criteria = new SearchConverter().Convert(request, restriction == null ? users : users & restriction);
            return SearchRequests.Run(criteria, model, model.PageInfo).Results.Select(result => new UserSearchResultData
            {
                FirstName = SearchRequests.TextOf(result, SearchUserProperty.FirstName),
                LastName = SearchRequests.TextOf(result, SearchUserProperty.LastName),
                DisplayName = SearchRequests.TextOf(result, SearchUserProperty.DisplayName),
                Email = SearchRequests.TextOf(result, SearchUserProperty.EmailAddress),
                Tags = (SearchRequests.TextOf(result, SearchUserProperty.Tags) ?? "").Split(new[] { ',' }, System.StringSplitOptions.RemoveEmptyEntries).ToList(),
                ProfileUrl = SearchRequests.TextOf(result, SearchUserProperty.QuickLink),
                Avatar = SearchRequests.TextOf(result, SearchUserProperty.Avatar),
                IsProfilePrivate = SearchRequests.NumberOf(result, SearchUserProperty.PrivateProfile) != 0
            }).ToList();
        }
    }
}
