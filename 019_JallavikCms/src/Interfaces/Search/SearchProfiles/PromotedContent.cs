using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Interfaces.Search.SearchProfiles
{
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// PromotedContent
    /// </summary>
    [Serializable]
    public class PromotedContent : IPromotedContent
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PromotedContent"/> class.
        /// </summary>
        public PromotedContent()
        {
            this.Id = string.Empty;
            this.Url = string.Empty;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PromotedContent"/> class.
        /// </summary>
        public PromotedContent(string id, string url)
        {
            this.Id = id;
            this.Url = url;
        }

        /// <summary>
        /// Content id.
        /// </summary>
        public string Id
        {
            get; set;
        }

        /// <summary>
        /// Content url.
        /// </summary>
        public string Url
        {
            get; set;
        }
    }

    /// <summary>
    /// KeywordProfile
    /// </summary>
    [Serializable]
    public class KeywordProfile : IKeywordProfile
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="KeywordProfile"/> class.
        /// </summary>
        public KeywordProfile()
        {
            this.Term = string.Empty;
            this.Promotions = new List<IPromotion>();
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        public KeywordProfile(
            string term, 
            ICollection<IUserProfile> userProfiles, 
            ICollection<IPromotion> promotions)
        {
            this.Term = term;
            this.Promotions = promotions;
        }

        /// <summary>
        /// Term.
        /// </summary>
        public string Term
        {
            get; set;
        }

        /// <summary>
        /// Promotion collection.
        /// </summary>
        public ICollection<IPromotion> Promotions
        {
            get; set;
        }

        /// <summary>
        /// Equals checking
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            KeywordProfile kp = obj as KeywordProfile;
            return kp != null && kp.Term == this.Term;
        }

        /// <summary>
        /// Equals checking
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            return this.Term.GetHashCode();
        }
    }

    /// <summary>
    /// Promotion
    /// </summary>
    [Serializable]
    public class Promotion : IPromotion
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Promotion"/> class.
        /// </summary>
        public Promotion()
        {
            this.Id = string.Empty;
            this.Name = string.Empty;
            this.Boost = 0;
            this.ExpressionTree = null;
            this.PromotedContent = new List<IPromotedContent>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Promotion"/> class.
        /// </summary>
        public Promotion(
            string id,
            string name, 
            Expression expressionTree,
            ICollection<IPromotedContent> promotions,
            int boost)
        {
            this.Id = id;
            this.Name = name;
            this.Boost = boost;
            this.ExpressionTree = expressionTree;
            this.PromotedContent = promotions;
        }
        /// <summary>
        /// Id.
        /// </summary>
        public string Id
        {
            get; set;
        }
 
        /// <summary>
        /// Name.
        /// </summary>
        public string Name
        {
            get; set;
        }

        /// <summary>
        /// Expression Tree.
        /// </summary>
        public Expression ExpressionTree
        {
            get; set;
        }

        /// <summary>
        /// Promoted Content.
        /// </summary>
        public ICollection<IPromotedContent> PromotedContent
        {
            get; set;
        }

        /// <summary>
        /// Boost.
        /// </summary>
        public int Boost
        {
            get; set;
        }
    }

    /// <summary>
    /// Contains the profile for a given person
    /// </summary>
    [Serializable]
    public class SearchProfile : ISearchProfile
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SearchProfile"/> class.
        /// </summary>
        public SearchProfile()
        {
            this.Name = string.Empty;
            this.Id = string.Empty;
            this.UserProfiles = new List<IUserProfile>();
            this.Promotions = new List<IPromotion>();
            this.KeywordProfiles = new HashSet<IKeywordProfile>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SearchProfile"/> class.
        /// </summary>
        /// <param name="name">Name.</param>
        /// <param name="userProfiles">UserProfiles.</param>
        /// <param name="promotions">KeywordProfiles.</param>
        /// <param name="keywordProfiles">KeywordProfiles.</param>
        public SearchProfile(
            string id,
            string name,
            ICollection<IUserProfile> userProfiles,
            ICollection<IPromotion> promotions,
            HashSet<IKeywordProfile> keywordProfiles)
        {
            this.Name = name;
            this.Id = id;
            this.UserProfiles = userProfiles;
            this.Promotions = promotions;
            this.KeywordProfiles = keywordProfiles;
        }

        /// <summary>
        /// User Profiles.  Search fields that will be directly filtered
        /// based on user.
        /// </summary>
        public ICollection<IUserProfile> UserProfiles
        {
            get; set;
        }

        /// <summary>
        /// Promotions.  Content which will be promoted when
        /// the search meets the promotion requirements.
        /// </summary>
        public ICollection<IPromotion> Promotions
        {
            get; set;
        }

        /// <summary>
        /// Keyword Profiles.  The content behavior that should occur
        /// when a specific term is searched. 
        /// </summary>
        public HashSet<IKeywordProfile> KeywordProfiles
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the SearchProfile Id
        /// </summary>
        public string Id
        {
            get; set;
        }

        /// <summary>
        /// Gets the SearchProfile name
        /// </summary>
        public string Name
        {
            get; set;
        }
    }

    /// <summary>
    /// Search Profile Criteria
    /// </summary>
    [Serializable]
    public class SearchProfileCriteria
    {
        /// <summary>
        /// Builds a search profile criteria
        /// </summary>
        public SearchProfileCriteria()
        {
        }
    }

    /// <summary>
    /// UserProfile
    /// </summary>
    [Serializable]
    public class UserProfile : IUserProfile
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="UserProfile"/> class.
        /// </summary>
        public UserProfile()
        {
            this.Name = string.Empty;
            this.Id = string.Empty;
            this.ExpressionTree = null;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UserProfile"/> class.
        /// </summary>
        public UserProfile(string id, string name, Expression expressionTree)
        {
            this.Name = name;
            this.Id = id;
            this.ExpressionTree = expressionTree;
        }

        /// <summary>
        /// Id.
        /// </summary>
        public string Id
        {
            get; set;
        }

        /// <summary>
        /// Name.
        /// </summary>
        public string Name
        {
            get; set;
        }

        /// <summary>
        /// ExpressionTree.
        /// </summary>
        public Expression ExpressionTree
        {
            get; set;
        }
    }
}
