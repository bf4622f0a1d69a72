/*
 * Integer property for a search result's rank. Built from a name only, it is the default rank with
 * IsDefault true; built with an ID, it carries RankID and IsDefault is false. RankConstants picks
 * the field name once from the search provider type.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Rank property on search result container.
    /// </summary>
    [DataContract]
    [Serializable]
    public class RankPropertyExpression : IntegerPropertyExpression
    {
        #region Constructors & Initialization

        public RankPropertyExpression()
            : this(RankConstants.RankField)
        {

        }

        public RankPropertyExpression(string name)
            : base(name)
        {
            IsDefault = true;
        }

        public RankPropertyExpression(string name, string id)
            : base(name)
        {
            RankID = id;
            IsDefault = false;
        }

        internal RankPropertyExpression(string id, string name, PropertyCategory category, IPropertyNameResolver resolver)
            : base(resolver.Resolve(name, category, PropertyType.Integer))
        {
            RankID = id;
            IsDefault = false;
        }

        #endregion Constructors & Initialization

        public string RankID
        {
            get; internal set;
        }

        public override void Accept(ExpressionVisitor visitor)
        {
            // The cast selects the IntegerPropertyExpression overload of Visit, so visitors handle
            // rank like any integer property.
            visitor.Visit(this as IntegerPropertyExpression);
        }

        /// <summary>
        /// Gets or sets a flag marking this as the default rank query (ID="" in JSON)
        /// </summary>
        public bool IsDefault
        {
            get;
            internal set;
        }
    }

    internal static class RankConstants
    {
        internal static readonly string RankField = GetRankField();

        private static string GetRankField()
        {
            // Computed once, when RankConstants is first used: "Rank" when the provider's class
            // name, lowercased, equals searchserversearchprovider, and "rank" otherwise.
            bool searchserverProvider = ObjectFactory.Get<ISearchProvider>().GetType().Name.ToLower() == "searchserversearchprovider";
            return searchserverProvider
                ? "Rank"
                : "rank";
        }
    }
}
