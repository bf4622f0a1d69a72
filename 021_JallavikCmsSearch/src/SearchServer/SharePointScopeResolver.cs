/*
 * Maps a scope expression to the content source name that keyword queries filter on, substituting
 * the configured content source name for the default scope.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.SearchServer
{
    public class SharePointScopeResolver
    {
        private static object sync;

        public SharePointScopeResolver(SearchServerSettingsData settings)
        {
            this.settings = settings;
        }

        static SharePointScopeResolver()
        {
            sync = new object();
        }

        private SearchServerSettingsData settings;

        /// <summary>
        /// Returns null when the scope value is null, empty or whitespace; the scope itself must
        /// not be null.
        /// </summary>
        public string Resolve(ScopeExpression scope)
        {
            string scopeName = null;

            if (!string.IsNullOrWhiteSpace(scope.Value))
            {
                // The comparison is by string value, so any scope carrying the default's value
                // gets the configured name.
                if (scope.Value == ScopeExpression.Default.Value)
                {
                    scopeName = settings.ContentSourceName;
                }
                else
                {
                    scopeName = scope.Value;
                }

                // Scope names are truncated after 60 characters
                if (scopeName.Length > 60)
                {
                    // This also applies to the configured content source name; a name of 60
                    // characters or fewer passes through unchanged, a longer one is replaced whole
                    // by the returned hash string.
                    scopeName = EkFunctions.GetXXHashString(scopeName);
                }
            }

            return scopeName;
        }
    }
}
