using System;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    [Serializable]
    public class SearchType
    {
        /// <summary>
        /// Starts null; the getter falls back to "ContentSource" whenever this is null or empty.
        /// </summary>
        private static string _scopePropertyName = null;

        /// <summary>
        /// Gets the name of the scope property.
        /// </summary>
        /// <value>The name of the property.</value>
        public static string ScopePropertyName
        {
            get
            {
                if (string.IsNullOrEmpty(_scopePropertyName))
                {
                    _scopePropertyName = "ContentSource";
                }
                return _scopePropertyName;
            }
        }

        /// <summary>
        /// Search for content by type
        /// </summary>
        /// <returns></returns>
        public static Expression IsContent()
        {
            // Each method builds a new Expression on every call by combining comparisons on
            // ContentType with the overloaded | and & operators.
            return (SearchContentProperty.ContentType == 1L) | (SearchContentProperty.ContentType == 2L)
                | (SearchContentProperty.ContentType == 9001L) | (SearchContentProperty.ContentType == 9002L);
        }

        /// <summary>
        /// Search for non user content (principally for standard and unified search)
        /// </summary>
        /// <returns></returns>
        public static Expression IsNonUserContent()
        {
            // Excludes only the user (201) and group (202) types that IsUser and IsGroup match.
            return SearchContentProperty.ContentType != 201L & SearchContentProperty.ContentType != 202L;
        }

        /// <summary>
        /// Search for Forum posts
        /// </summary>
        /// <returns></returns>
        public static Expression IsForum()
        {
            return SearchContentProperty.ContentType == 1111L;
        }

        /// <summary>
        /// Search for multimedia content
        /// </summary>
        /// <returns></returns>
        public static Expression IsMultimedia()
        {
            return (SearchContentProperty.ContentType == 104L) | (SearchContentProperty.ContentType == 9104L);
        }

        /// <summary>
        /// Search for document content
        /// </summary>
        /// <returns></returns>
        public static Expression IsDocument()
        {
            // Both ranges are inclusive, so they cover the multimedia values 104 and 9104 that
            // IsMultimedia matches.
            return (SearchContentProperty.ContentType >= 101L) & (SearchContentProperty.ContentType <= 106L)
                | (SearchContentProperty.ContentType >= 9101L) & (SearchContentProperty.ContentType <= 9106L);
        }

        /// <summary>
        /// Search for commerce product content
        /// </summary>
        /// <returns></returns>
        public static Expression IsProduct()
        {
            return SearchContentProperty.ContentType == 3333L;
        }
        
        /// <summary>
        /// Search for user objects
        /// </summary>
        /// <returns></returns>
        public static Expression IsUser()
        {
            return SearchContentProperty.ContentType == 201L;
        }

        /// <summary>
        /// Search for group objects
        /// </summary>
        /// <returns></returns>
        public static Expression IsGroup()
        {
            return SearchContentProperty.ContentType == 202L;
        }

        /// <summary>
        /// Search for external content objects
        /// </summary>
        /// <returns></returns>
        public static Expression IsExternal()
        {
            // This reads the current search settings on every call; requestInfoProvider is fetched
            // but never used.
            var requestInfoProvider = ObjectFactory.GetRequestInfoProvider();
            var searchSettingsProvider = ObjectFactory.GetSearchSettings();

            SearchSettingsData settingsData = searchSettingsProvider.GetItem();

            // With no settings, this matches any non-empty scope value; otherwise it matches any
            // scope that differs from the configured ContentSource.
            return null == settingsData
                      ? PropertyExpression.CreateStringProperty(ScopePropertyName) != string.Empty
                      : PropertyExpression.CreateStringProperty(ScopePropertyName) != settingsData.ContentSource;
        }

    }
}
