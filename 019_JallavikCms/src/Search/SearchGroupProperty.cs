using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Contains strongly-typed properties a user can 
    /// use when adding query expressions using the fluent
    /// api.
    /// 
    /// For example: FilterExpression.Property("GroupId").EqualTo(0);
    /// </summary>
    public static class SearchGroupProperty
    {
        /// <summary>
        /// Index field names for community groups. Several differ from the public name: CreatorId
        /// reads "createduser", Tags reads "usertags" and Type reads "contenttype1".
        /// </summary>
        private const string IdPropertyName = "groupid";
        private const string NamePropertyName = "groupname";
        private const string PathPropertyName = "grouppath";
        private const string LocationPropertyName = "grouplocation";
        private const string EnrollPropertyName = "groupenroll";
        private const string ShortDescriptionPropertyName = "shortdescription";
        private const string LongDescriptionPropertyName = "longdescription";
        private const string CreatorPropertyName = "createduser";
        private const string TagsPropertyName = "usertags";
        private const string AvatarPropertyName = "avatar";
        private const string TaxonomyCategoryPropertyName = "taxonomycategory";
        private const string DateModifiedPropertyName = "datemodified";
        private const string HighlightedSummaryPropertyName = "hithighlightedsummary";
        private const string TitlePropertyName = "title";
        private const string QuickLinkPropertyName = "quicklink";
        private const string RankPropertyName = "rank";
        private const string SizePropertyName = "size";
        private const string EmailAddressPropertyName = "emailaddress";
        private const string ContentTypePropertyName = "contenttype1";
        /// <summary>
        /// Cached expressions, built on first access and shared by all callers.
        /// </summary>
        private static IntegerPropertyExpression idProperty;
        private static StringPropertyExpression nameProperty;
        private static StringPropertyExpression pathProperty;
        private static StringPropertyExpression locationProperty;
        private static BooleanPropertyExpression enrollProperty;
        private static StringPropertyExpression shortDescriptionProperty;
        private static StringPropertyExpression longDescriptionProperty;
        private static IntegerPropertyExpression creatorIdProperty;
        private static StringPropertyExpression tagsProperty;
        private static StringPropertyExpression avatarProperty;
        private static StringPropertyExpression taxonomyCategoryProperty;
        private static DatePropertyExpression dateModifiedProperty;
        private static StringPropertyExpression highlightedSummaryProperty;
        private static StringPropertyExpression titleProperty;
        private static StringPropertyExpression quickLinkProperty;
        private static IntegerPropertyExpression sizeProperty;
        private static StringPropertyExpression emailAddressProperty;

        /// <summary>
        /// type identifies the type of document or record. for content - 7
        /// SEARCH_CONTENT_ACTIVE = 7,
        /// </summary>
        private static IntegerPropertyExpression contentTypeProperty;

        /// <summary>
        /// result set ordering
        /// </summary>
        private static IntegerPropertyExpression rankProperty;

        #region "Expressions"
        
        /// <summary>
        /// Gets the integer property expression for the id field.  expressions are scoped to the 
        /// index being queried.  Ids are not unique across indexes and can be mixed.
        /// </summary>
        public static IntegerPropertyExpression Id
        {
            get
            {
                // Same unsynchronized lazy pattern as the product properties: a race may build a
                // duplicate, and the later one is kept.
                if (idProperty == null)
                {
                    idProperty = PropertyExpression.CreateIntegerProperty(IdPropertyName, PropertyCategory.Core);
                }

                return idProperty;
            }
        }
        
        /// <summary>
        /// Gets the string property expression for the name field.
        /// </summary>
        public static StringPropertyExpression Name
        {
            get
            {
                if ((object)nameProperty == null)
                {
                    nameProperty = PropertyExpression.CreateStringProperty(NamePropertyName, PropertyCategory.Core);
                }

                return nameProperty;
            }
        }
                
        /// <summary>
        /// Gets the string property expression for the quicklink field.
        /// </summary>
        public static StringPropertyExpression QuickLink
        {
            get
            {
                if ((object)quickLinkProperty == null)
                {
                    quickLinkProperty = PropertyExpression.CreateStringProperty(QuickLinkPropertyName, PropertyCategory.Core);
                }

                return quickLinkProperty;
            }
        }

        /// <summary>
        /// search property for taxonomy heading
        /// </summary>
        public static StringPropertyExpression TaxonomyCategory
        {
            get
            {
                if ((object)taxonomyCategoryProperty == null)
                {
                    taxonomyCategoryProperty = PropertyExpression.CreateStringProperty(TaxonomyCategoryPropertyName, PropertyCategory.Core);
                }
    
                return taxonomyCategoryProperty;
            }
        }
        
        /// <summary>
        /// Gets the integer property expression for the creatorid field.
        /// </summary>
        public static IntegerPropertyExpression CreatorId
        {
            get
            {
                if (creatorIdProperty == null)
                {
                    // Integer expression over "createduser", so it matches a user id, not a name.
                    creatorIdProperty = PropertyExpression.CreateIntegerProperty(CreatorPropertyName, PropertyCategory.Core);
                }

                return creatorIdProperty;
            }
        }
        
        /// <summary>
        /// Gets the boolean property expression for the enroll field.
        /// </summary>
        public static BooleanPropertyExpression Enroll
        {
            get
            {
                if (enrollProperty == null)
                {
                    // Boolean over "groupenroll". Only true/false comparisons apply.
                    enrollProperty = PropertyExpression.CreateBooleanProperty(EnrollPropertyName, PropertyCategory.Core);
                }

                return enrollProperty;
            }
        }
        
        /// <summary>
        /// Gets the string property expression for the location field.
        /// </summary>
        public static StringPropertyExpression Location
        {
            get
            {
                if ((object)locationProperty == null)
                {
                    locationProperty = PropertyExpression.CreateStringProperty(LocationPropertyName, PropertyCategory.Core);
                }

                return locationProperty;
            }
        }
        
        /// <summary>
        /// Gets the string property expression for the shortdescription field.
        /// </summary>
        public static StringPropertyExpression ShortDescription
        {
            get
            {
                if ((object)shortDescriptionProperty == null)
                {
                    shortDescriptionProperty = PropertyExpression.CreateStringProperty(ShortDescriptionPropertyName, PropertyCategory.Core);
                }

                return shortDescriptionProperty;
            }
        }
        
        /// <summary>
        /// Gets the string property expression for the longdescription field.
        /// </summary>
        public static StringPropertyExpression LongDescription
        {
            get
            {
                if ((object)longDescriptionProperty == null)
                {
                    longDescriptionProperty = PropertyExpression.CreateStringProperty(LongDescriptionPropertyName, PropertyCategory.Core);
                }

                return longDescriptionProperty;
            }
        }
        
        /// <summary>
        /// search property for folder path
        /// </summary>
        public static StringPropertyExpression Path
        {
            get
            {
                if ((object)pathProperty == null)
                {
                    pathProperty = PropertyExpression.CreateStringProperty(PathPropertyName, PropertyCategory.Core);
                }
    
                return pathProperty;
            }
        }
        
        /// <summary>
        /// Gets the string property expression for the tags field.
        /// </summary>
        public static StringPropertyExpression Tags
        {
            get
            {
                if ((object)tagsProperty == null)
                {
                    tagsProperty = PropertyExpression.CreateStringProperty(TagsPropertyName, PropertyCategory.Core);
                }

                return tagsProperty;
            }
        }

        /// <summary>
        /// Gets the numeric property for ordering results.
        /// </summary>
        public static IntegerPropertyExpression Rank
        {
            get
            {
                if (rankProperty == null)
                {
                    // Rank comes from the dedicated factory, so RankPropertyName stays unused.
                    rankProperty = PropertyExpression.CreateRankProperty();
                }

                return rankProperty;
            }
        }

        /// <summary>
        /// search property for search summary
        /// </summary>
        public static StringPropertyExpression HighlightedSummary
        {
            get
            {
                if ((object)highlightedSummaryProperty == null)
                {
                    // Highlighted summary, Title and Size omit the category, so they take the
                    // factory default instead of Core.
                    highlightedSummaryProperty = PropertyExpression.CreateStringProperty(HighlightedSummaryPropertyName);
                }
    
                return highlightedSummaryProperty;
            }
        }
        
        /// <summary>
        /// Gets the string property expression for the avatar field.
        /// </summary>
        public static StringPropertyExpression Avatar
        {
            get
            {
                if ((object)avatarProperty == null)
                {
                    avatarProperty = PropertyExpression.CreateStringProperty(AvatarPropertyName, PropertyCategory.Core);
                }

                return avatarProperty;
            }
        }
        
        /// <summary>
        /// Gets the datetime property expression for the datemodified field.
        /// </summary>
        public static DatePropertyExpression DateModified
        {
            get
            {
                if (dateModifiedProperty == null)
                {
                    // Date expression, so range comparisons use DateTime values.
                    dateModifiedProperty = PropertyExpression.CreateDateProperty(DateModifiedPropertyName, PropertyCategory.Core);
                }

                return dateModifiedProperty;
            }
        }
        
        /// <summary>
        /// search property for titles
        /// </summary>
        public static StringPropertyExpression Title
        {
            get
            {
                if ((object)titleProperty == null)
                {
                    titleProperty = PropertyExpression.CreateStringProperty(TitlePropertyName);
                }
    
                return titleProperty;
            }
        }
        
        /// <summary>
        /// Gets the size of the document.
        /// </summary>
        public static IntegerPropertyExpression Size
        {
            get
            {
                if (sizeProperty == null)
                {
                    sizeProperty = PropertyExpression.CreateIntegerProperty(SizePropertyName);
                }

                return sizeProperty;
			}
        }
        
        /// <summary>
        /// Gets the string property expression for the emailaddress field.
        /// </summary>
        public static StringPropertyExpression EmailAddress
        {
            get
            {
                if ((object)emailAddressProperty == null)
                {
                    emailAddressProperty = PropertyExpression.CreateStringProperty(EmailAddressPropertyName, PropertyCategory.Core);
                }

                return emailAddressProperty;
            }
        }

        /// <summary>
        /// Gets a property that contains content type: 
        /// SEARCH_CONTENT_ACTIVE = 7,
        /// </summary>
        public static IntegerPropertyExpression Type
        {
            get
            {
                if (contentTypeProperty == null)
                {
                    // Filter with 7 for active content, per the summary. Note that the field is
                    // "contenttype1", not "contenttype".
                    contentTypeProperty = PropertyExpression.CreateIntegerProperty(ContentTypePropertyName, PropertyCategory.Core);
                }

                return contentTypeProperty;
            }
        }

        #endregion
    }
}
