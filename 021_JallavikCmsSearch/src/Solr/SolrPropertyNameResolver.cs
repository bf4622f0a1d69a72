namespace Jallavik.Cms.Search.Solr
{
    #region Using Directives
    using System;
    using System.Collections.Generic;
    using System.Text.RegularExpressions;

    using Jallavik.Cms.Search.Expressions;
    #endregion

    /// <summary>
    /// Resolves friendly property names to the form which can be used to index the content.
    /// </summary>
    public class SolrPropertyNameResolver : IPropertyNameResolver
    {
        #region Construction

        /// <summary>
        /// Initializes a new instance of the <see cref="SolrPropertyNameResolver"/> class.
        /// </summary>
        public SolrPropertyNameResolver()
        {
        }
        #endregion

        #region Public

        #region IPropertyNameResolver

        /// <summary>
        /// Resolves a property name to the specific search engine form.
        /// </summary>
        /// <param name="name">The friendly name of the property.</param>
        /// <param name="category">An enum representing the property category.</param>
        /// <param name="type">An enum representing the data type of the property.</param>
        /// <returns>The source name of the property.</returns>
        public string Resolve(string name, PropertyCategory category, PropertyType type)
        {
            return this.Resolve(name, category, type, true);
        }

        /// <summary>
        /// Resolves a property name to the specific search engine form.
        /// </summary>
        /// <param name="name">The friendly name of the property.</param>
        /// <param name="category">An enum representing the property category.</param>
        /// <param name="type">An enum representing the data type of the property.</param>
        /// <param name="stripChars">Indicates whether disallowed property characters should be removed.</param>
        /// <returns>The source name of the property.</returns>        
        public string Resolve(string name, PropertyCategory category, PropertyType type, bool stripChars)
        {
            string prefix;
            // Score fields and untyped properties take no prefix, so "rank" resolves to the bare
            // name "score" and an Unknown-typed name passes through without one.
            if (category == PropertyCategory.Score || type == PropertyType.Unknown)
            {
                prefix = string.Empty;
            }
            else
            {
                // The prefix is "e", then the category letter, then the type letter: a Metadata
                // Integer property named "Page Count" becomes "emi" + "pagecount" =
                // "emipagecount". A category or type missing from the maps throws
                // KeyNotFoundException.
                prefix = string.Format("e{0}{1}", PropertyCategoryMap[category], PropertyTypeMap[type]);
            }

            return prefix + this.CreatePropertyName(name, category, stripChars);
        }
        #endregion
        #endregion

        #region Private

        #region Methods

        /// <summary>
        /// Creates a property name given the provided arguments.
        /// </summary>
        /// <param name="name">The friendly name of the property.</param>
        /// <param name="category">The property category.</param>
        /// <param name="stripChars">Indicates whether disallowed search engine characters should be removed.</param>
        /// <returns>The source name of the property.</returns>
        private string CreatePropertyName(string name, PropertyCategory category, bool stripChars)
        {
            string propertyName;

            // The friendly-name lookup is case-sensitive, so "Rank" is not mapped and is kept as
            // given.
            if (PropertyNameMap.ContainsKey(name))
            {
                propertyName = PropertyNameMap[name];
            }
            else
            {
                propertyName = name;
            }

            // Score names are never stripped or lower-cased, so the mapped "score" stays exactly
            // as the index expects it.
            if (stripChars && category != PropertyCategory.Score)
            {
                // Every run of characters outside ASCII letters and digits is removed before
                // lower-casing: "Last_Modified Date" becomes "lastmodifieddate". A name made only
                // of such characters ends up empty.
                propertyName = InvalidPropertyCharacterPattern.Replace(propertyName, string.Empty).ToLower();
            }

            return propertyName;
        }
        #endregion
        #endregion

        #region Constants

        /// <summary>
        /// Maps property categories to the Solr specific prefixes.
        /// </summary>
        public static readonly IDictionary<PropertyCategory, string> PropertyCategoryMap = new Dictionary<PropertyCategory, string>
                                                                                               {
                                                                                                   { PropertyCategory.Core, "b" }, 
                                                                                                   { PropertyCategory.Content, "c" }, 
                                                                                                   { PropertyCategory.Metadata, "m" }, 
                                                                                                   { PropertyCategory.SmartForms, "s" },
                                                                                                   { PropertyCategory.Score, string.Empty }
                                                                                               };

        /// <summary>
        /// Maps property types to the Solr specific type suffixes.
        /// </summary>                                             
        public static readonly IDictionary<PropertyType, string> PropertyTypeMap = new Dictionary<PropertyType, string>
                                                                                   {
                                                                                       { PropertyType.Boolean, "b" },
                                                                                       { PropertyType.DateTime, "d" },
                                                                                       { PropertyType.Decimal, "f" },
                                                                                       { PropertyType.Integer, "i" },
                                                                                       { PropertyType.String, "t" },
                                                                                       { PropertyType.Unknown, string.Empty }
                                                                                   };

        /// <summary>
        /// The regular expression for invalid Solr property characters.
        /// </summary>
        private static readonly Regex InvalidPropertyCharacterPattern = new Regex("[^0-9a-zA-Z]+", RegexOptions.Compiled);

        /// <summary>
        /// Maps friendly names to actual Solr index names
        /// </summary>
        public static readonly IDictionary<string, string> PropertyNameMap = new Dictionary<string, string>
                                                                                 {
                                                                                     { "rank", "score" },
                                                                                     { "ContentSource", "contentsource" }
                                                                                 };
        #endregion
    }
}
