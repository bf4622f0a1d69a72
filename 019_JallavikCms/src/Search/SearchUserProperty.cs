/*
 * Exposes the fields of a user search result as typed property expressions that can be used to
 * build queries or to read values from a result through its typed indexers. Each public static
 * getter creates its expression on first read from one of the lower-case name constants and stores
 * it in a matching static field, so later reads return that same instance. Most expressions are
 * created in PropertyCategory.Core. Path, HighlightedSummary and Size use the factory overload
 * without a category, and Rank comes from a dedicated rank factory. No call order is required,
 * because every getter creates what it needs on demand.
 */
using System;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// All members are static, so the cached expressions are shared by every caller in the
    /// application domain rather than owned by any one query.
    /// </summary>
    public static class SearchUserProperty
    {
        #region Constants

        /// <summary>
        /// Field names as stored in the search index, all lower case; each getter passes one of
        /// these to a PropertyExpression factory, so editing a value changes which indexed field
        /// every query and result lookup built from that getter refers to.
        /// </summary>
        private const string UserIdPropertyName = "userid";
        private const string ContentLanguagePropertyName = "contentlanguage";
        private const string UserNamePropertyName = "username";
        private const string EmailAddressPropertyName = "emailaddress";
        private const string TagsPropertyName = "usertags";
        private const string DisplayNamePropertyName = "displayname";
        private const string FirstNamePropertyName = "firstname";
        private const string LastNamePropertyName = "lastname";
        /// <summary>
        /// The trailing digit is part of the indexed field name that the Type getter targets, so it
        /// must be kept as is.
        /// </summary>
        private const string ContentTypePropertyName = "contenttype1";
        private const string AvatarPropertyName = "avatar";
        private const string MapLongitudePropertyName = "maplongitude";
        private const string MapLatitudePropertyName = "maplatitude";
        private const string MapAddressPropertyName = "mapaddress";
        private const string QuickLinkPropertyName = "quicklink";
        private const string TaxonomyCategoryPropertyName = "taxonomycategory";
        private const string PathPropertyName = "path";
        private const string RankPropertyName = "rank";
        private const string HighlightedSummaryPropertyName = "hithighlightedsummary";
        private const string SizePropertyName = "size";
        private const string DateModifiedPropertyName = "datemodified";
        /// <summary>
        /// This field is exposed as an integer expression by PrivateProfile, not as a boolean, so
        /// queries against it compare numbers.
        /// </summary>
        private const string PrivateProfilePropertyName = "privateprofile";
        private const string FriendsPropertyName = "userfriends";
        private const string MembershipUserPropertyName = "membershipuser";

        #endregion

        #region Fields

        /// <summary>
        /// Cache for the lazily created expressions; each field stays null until its getter is
        /// first read and is not reset anywhere in this class afterwards.
        /// </summary>
        private static IntegerPropertyExpression idProperty;
        private static IntegerPropertyExpression languageProperty;
        private static StringPropertyExpression userNameProperty;
        private static StringPropertyExpression firstNameProperty;
        private static StringPropertyExpression lastNameProperty;
        private static StringPropertyExpression emailAddressProperty;
        private static StringPropertyExpression displayNameProperty;
        private static StringPropertyExpression quickLinkProperty;
        private static StringPropertyExpression taxonomyCategoryProperty;
        private static StringPropertyExpression pathProperty;
        private static StringPropertyExpression tagsProperty;
        private static StringPropertyExpression highlightedSummaryProperty;
        private static IntegerPropertyExpression sizeProperty;
        private static StringPropertyExpression avatarProperty;
        private static IntegerPropertyExpression contentTypeProperty;
        private static DecimalPropertyExpression mapLongitudeProperty;
        private static DecimalPropertyExpression mapLatitudeProperty;
        private static StringPropertyExpression mapAddressProperty;
        private static DatePropertyExpression dateModifiedProperty;
        private static IntegerPropertyExpression privateProfileProperty;
        private static StringPropertyExpression friendsProperty;
        private static BooleanPropertyExpression membershipUserProperty;
        private static IntegerPropertyExpression rankProperty;

        #endregion

        #region Properties

        /// <summary>
        /// Represents the id property for a user.
        /// </summary>
        public static IntegerPropertyExpression Id
        {
            // On the first read this creates an integer expression named "userid" in the Core
            // category and stores it; a second read finds idProperty non-null and returns the very
            // same object.
            get
            {
                // Non-string expression types are compared to null directly here, while the string
                // getters below cast to object first.
                if (idProperty == null)
                {
                    idProperty = PropertyExpression.CreateIntegerProperty(UserIdPropertyName, PropertyCategory.Core);
                }

                return idProperty;
            }
        }

        /// <summary>
        /// Represents the language property.
        /// </summary>
        public static IntegerPropertyExpression Language
        {
            get
            {
                if (languageProperty == null)
                {
                    // The user's language is read from the contentlanguage field, the same
                    // constant name a content item would use, rather than a user-specific name.
                    languageProperty = PropertyExpression.CreateIntegerProperty(ContentLanguagePropertyName, PropertyCategory.Core);
                }

                return languageProperty;
            }
        }

        /// <summary>
        /// Represents the user name property for a user.
        /// </summary>
        public static StringPropertyExpression UserName
        {
            get
            {
                // The cast to object makes this a plain reference test for null;
                // StringPropertyExpression comparisons with a string, as used in SearchType, build
                // a query expression instead of returning a bool.
                if ((object)userNameProperty == null)
                {
                    userNameProperty = PropertyExpression.CreateStringProperty(UserNamePropertyName, PropertyCategory.Core);
                }

                return userNameProperty;
            }
        }

        /// <summary>
        /// Represents the email address property for a user.
        /// </summary>
        public static StringPropertyExpression EmailAddress
        {
            get
            {
                if ((object)emailAddressProperty == null)
                {
                    // Same lazy pattern as UserName: create once in the Core category, then return
                    // the cached expression.
                    emailAddressProperty = PropertyExpression.CreateStringProperty(EmailAddressPropertyName, PropertyCategory.Core);
                }

                return emailAddressProperty;
            }
        }

        /// <summary>
        /// Represents the display name property for a user.
        /// </summary>
        public static StringPropertyExpression DisplayName
        {
            get
            {
                if ((object)displayNameProperty == null)
                {
                    displayNameProperty = PropertyExpression.CreateStringProperty(DisplayNamePropertyName, PropertyCategory.Core);
                }

                return displayNameProperty;
            }
        }

        /// <summary>
        /// Represents the quick link property for a user.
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
        /// Represents the taxonomy category property for a user.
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
        /// Represents the path for a user.
        /// </summary>
        public static StringPropertyExpression Path
        {
            get
            {
                if ((object)pathProperty == null)
                {
                    // Unlike most user properties, the path expression is created without a
                    // PropertyCategory argument, so it takes whatever category that factory
                    // overload assigns.
                    pathProperty = PropertyExpression.CreateStringProperty(PathPropertyName);
                }

                return pathProperty;
            }
        }

        /// <summary>
        /// Represents the tags for a user.
        /// </summary>
        public static StringPropertyExpression Tags
        {
            get
            {
                if ((object)tagsProperty == null)
                {
                    // Tags are a single string expression, not a multi-value one, so any list of
                    // tags arrives as one string value.
                    tagsProperty = PropertyExpression.CreateStringProperty(TagsPropertyName, PropertyCategory.Core);
                }

                return tagsProperty;
            }
        }

        /// <summary>
        /// Represents how well a user matched a search.
        /// </summary>
        public static IntegerPropertyExpression Rank
        {
            get
            {
                // The rank expression takes no name from this class; CreateRankProperty decides
                // both its name and its settings.
                if (rankProperty == null)
                {
                    // Because Rank is created by the shared factory, it may refer to the same
                    // field as rank properties exposed elsewhere.
                    rankProperty = PropertyExpression.CreateRankProperty();
                }

                return rankProperty;
            }
        }

        /// <summary>
        /// Represents the highlighted summary for a user.
        /// </summary>
        public static StringPropertyExpression HighlightedSummary
        {
            get
            {
                if ((object)highlightedSummaryProperty == null)
                {
                    // Created without a category, like Path and Size; the summary comes from the
                    // search engine rather than from stored user data.
                    highlightedSummaryProperty = PropertyExpression.CreateStringProperty(HighlightedSummaryPropertyName);
                }

                return highlightedSummaryProperty;
            }
        }

        /// <summary>
        /// Represents the size for a user.
        /// </summary>
        public static IntegerPropertyExpression Size
        {
            get
            {
                if (sizeProperty == null)
                {
                    // Size also uses the overload without a category and is read as an integer.
                    sizeProperty = PropertyExpression.CreateIntegerProperty(SizePropertyName);
                }

                return sizeProperty;
            }
        }

        /// <summary>
        /// Represents the avatar path property for a user.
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
        /// Represents the content type property for a user.
        /// </summary>
        public static IntegerPropertyExpression Type
        {
            get
            {
                if (contentTypeProperty == null)
                {
                    // The content type is an integer, so SearchType tests such as IsUser can
                    // compare it against numeric constants.
                    contentTypeProperty = PropertyExpression.CreateIntegerProperty(ContentTypePropertyName, PropertyCategory.Core);
                }

                return contentTypeProperty;
            }
        }

        /// <summary>
        /// Represents the map longitude property for a user.
        /// </summary>
        public static DecimalPropertyExpression MapLongitude
        {
            get
            {
                if (mapLongitudeProperty == null)
                {
                    // Longitude and latitude are decimal expressions, so results return them as
                    // double values through the decimal indexer.
                    mapLongitudeProperty = PropertyExpression.CreateDecimalProperty(MapLongitudePropertyName, PropertyCategory.Core);
                }

                return mapLongitudeProperty;
            }
        }

        /// <summary>
        /// Represents the map latitude property for a user.
        /// </summary>
        public static DecimalPropertyExpression MapLatitude
        {
            get
            {
                if (mapLatitudeProperty == null)
                {
                    // Created in Core like MapLongitude; both coordinates must be present in the
                    // result for a position to be formed from them.
                    mapLatitudeProperty = PropertyExpression.CreateDecimalProperty(MapLatitudePropertyName, PropertyCategory.Core);
                }

                return mapLatitudeProperty;
            }
        }

        /// <summary>
        /// Represents the map address property for a user.
        /// </summary>
        public static StringPropertyExpression MapAddress
        {
            get
            {
                if ((object)mapAddressProperty == null)
                {
                    mapAddressProperty = PropertyExpression.CreateStringProperty(MapAddressPropertyName, PropertyCategory.Core);
                }

                return mapAddressProperty;
            }
        }

        /// <summary>
        /// Represents the date modified property for a user.
        /// </summary>
        public static DatePropertyExpression DateModified
        {
            get
            {
                if (dateModifiedProperty == null)
                {
                    // Exposed as a date expression, so reading it from a result yields a DateTime
                    // through the date indexer.
                    dateModifiedProperty = PropertyExpression.CreateDateProperty(DateModifiedPropertyName, PropertyCategory.Core);
                }

                return dateModifiedProperty;
            }
        }

        /// <summary>
        /// Represents the first name property for a user.
        /// </summary>
        public static StringPropertyExpression FirstName
        {
            get
            {
                if ((object)firstNameProperty == null)
                {
                    firstNameProperty = PropertyExpression.CreateStringProperty(FirstNamePropertyName, PropertyCategory.Core);
                }

                return firstNameProperty;
            }
        }

        /// <summary>
        /// Represents the last name property for a user.
        /// </summary>
        public static StringPropertyExpression LastName
        {
            get
            {
                if ((object)lastNameProperty == null)
                {
                    lastNameProperty = PropertyExpression.CreateStringProperty(LastNamePropertyName, PropertyCategory.Core);
                }

                return lastNameProperty;
            }
        }

        /// <summary>
        /// Represents the privacy setting for a profile.
        /// </summary>
        public static IntegerPropertyExpression PrivateProfile
        {
            get
            {
                if (privateProfileProperty == null)
                {
                    // Lazily created integer expression for the privacy flag; callers compare it
                    // with numeric values rather than true or false.
                    privateProfileProperty = PropertyExpression.CreateIntegerProperty(PrivateProfilePropertyName, PropertyCategory.Core);
                }

                return privateProfileProperty;
            }
        }

        /// <summary>
        /// Represents a user's friends property.
        /// </summary>
        public static StringPropertyExpression UserFriends
        {
            get
            {
                if ((object)friendsProperty == null)
                {
                    // The friends list is one string expression, so filtering on it works on that
                    // single string value.
                    friendsProperty = PropertyExpression.CreateStringProperty(FriendsPropertyName, PropertyCategory.Core);
                }

                return friendsProperty;
            }
        }

        /// <summary>
        /// Represents the membership user property for a user.
        /// </summary>
        public static BooleanPropertyExpression MembershipUser
        {
            get
            {
                if (membershipUserProperty == null)
                {
                    // The only boolean user property; the null check works the same way as for the
                    // integer and decimal fields above.
                    membershipUserProperty = PropertyExpression.CreateBooleanProperty(MembershipUserPropertyName, PropertyCategory.Core);
                }

                return membershipUserProperty;
            }
        }

        #endregion
    }
}
