using Jallavik.Cms.Common;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.SS2010
{
    /// <summary>
    /// This class is a helper that is used during keyword query translation when creating Sharepoint scope expressions.
    /// When there are scope expressions used as query filters, this class will determine whether to use the index name
    /// or a hash string of the index name in keyword query. This is needed because scopes names cannot be longer than 60 
    /// characters. This class will consider the root scope(the one represented by ScopeExpression.Default) and will 
    /// resolve it to the index name for keyword queries. This is done because Search Server 2010 will sometimes alter
    /// the content source name during index build time to avoid North American diacratical characters.
    /// </summary>
    public class SharePointScopeResolver
    {
        private static object sync;

        private SearchServerSettingsData settings;

        static SharePointScopeResolver()
        {
            sync = new object();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SharePointScopeResolver"/> class.
        /// </summary>
        /// <param name="settings">The settings.</param>
        public SharePointScopeResolver(SearchServerSettingsData settings)
        {
            this.settings = settings;
        }

        /// <summary>
        /// Resolves the specified scope expression.
        /// </summary>
        /// <param name="scope">The scope.</param>
        /// <returns></returns>
        public string Resolve(ScopeExpression scope)
        {
            // Stays null when the scope value is null, empty or whitespace; the keyword builder
            // then writes scope:"" for that entry.
            string scopeString = null;

            if (!string.IsNullOrWhiteSpace(scope.Value))
            {
                // The root scope is compared by value, not by reference, so any scope whose value
                // matches ScopeExpression.Default resolves to the configured content source name.
                if (scope.Value == ScopeExpression.Default.Value)
                {
                    scopeString = this.settings.ContentSourceName;
                }
                else
                {
                    scopeString = scope.Value;
                }

                // can't have a scope that is longer than
                // 60 characters
                if (scopeString.Length > 60)
                {
                    scopeString = EkFunctions.GetXXHashString(scopeString);
                }
            }

            return scopeString;
        }
    }
}
