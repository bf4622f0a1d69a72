/*
 * Translates legacy search field names and sort orders into PropertyExpression values, keeping one
 * lazily built table per kind of search (content, map, user, group and product), a table keyed by
 * WebSearchOrder, and a combined user-and-group property set. Each public map getter takes the one
 * shared lock, builds its table on first read through the matching Initialize method, and from
 * then on returns that same dictionary instance to every caller. The matching *Properties getters
 * read a map through its getter and copy its values into a new HashSet on each call.
 * CommunitySearchProperties is built once from a fixed list and cached instead. The Initialize
 * methods run only from their getter, under the lock, while their field is still null.
 */
namespace Jallavik.Cms.Search.Compatibility
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Search.Expressions;
    using WebSearchOrder = Jallavik.Cms.WebSearch.SearchData.WebSearchOrder;

    /// <summary>
    /// Every member is static, so each table is built at most once and then shared by all callers
    /// for the rest of the process's life.
    /// </summary>
    public class PropertyMappings
    {
        /// <summary>
        /// Stays null until ContentSearchPropertyMap is first read. Its keys are all lowercase, and
        /// the dictionary uses the default case-sensitive string comparer, so a lookup must match
        /// that casing exactly.
        /// </summary>
        private static Dictionary <string, PropertyExpression> _contentSearchMappings;

        /// <summary>
        /// Holds the same 17 pairs as the content table plus four map keys. It is filled by its own
        /// Initialize method, so editing one list does not change the other.
        /// </summary>
        private static Dictionary <string, PropertyExpression> _mapSearchMappings;

        private static Dictionary <string, PropertyExpression> _userSearchMappings;

        private static Dictionary <string, PropertyExpression> _groupSearchMappings;

        /// <summary>
        /// Keys here mix lowercase names with mixed-case ones such as "CMSSize". Because the
        /// comparer is case-sensitive, callers must use the exact casing written in
        /// InitializeProductSearchMapping.
        /// </summary>
        private static Dictionary <string, PropertyExpression> _productSearchMappings;

        /// <summary>
        /// Keyed by the WebSearchOrder enum rather than by a string, and every value stored in it
        /// is a SearchContentProperty.
        /// </summary>
        private static Dictionary <WebSearchOrder, PropertyExpression> _orderMappings;

        /// <summary>
        /// Unlike the other *Properties results, this set is cached in a field and is not derived
        /// from any dictionary.
        /// </summary>
        private static HashSet <PropertyExpression> _communitySearchProperties;

        /// <summary>
        /// One lock guards the first build of every table, so building one table briefly blocks
        /// readers of all the others. After the build, each getter still takes the lock, but only
        /// for the null check.
        /// </summary>
        private static readonly object _initLock = new object();

        /// <summary>
        /// Returns the shared, mutable dictionary itself, so an entry a caller adds or removes
        /// changes it for every other caller. The lock covers only the null check and the first
        /// build, not what callers do with the result.
        /// </summary>
        public static Dictionary <WebSearchOrder, PropertyExpression> OrderMap
        {
            get
            {
                lock (_initLock)
                {
                    if (_orderMappings == null)
                    {
                        // Only the WebSearchOrder values listed in InitializeOrderMappings get an
                        // entry. For any other value the indexer throws KeyNotFoundException and
                        // TryGetValue returns false.
                        InitializeOrderMappings();
                    }

                    return _orderMappings;
                }
            }
        }

        /// <summary>
        /// The same legacy key can name a different property here than in the content table. For
        /// example "edescription" gives SearchUserProperty.Avatar here but
        /// SearchContentProperty.Description there, so callers must pick the map that matches the
        /// kind of search.
        /// </summary>
        public static Dictionary <string, PropertyExpression> UserSearchPropertyMap
        {
            get
            {
                lock (_initLock)
                {
                    if (_userSearchMappings == null)
                    {
                        InitializeUserSearchMapping();
                    }

                    return _userSearchMappings;
                }
            }
        }

        public static HashSet <PropertyExpression> UserSearchProperties
        {
            get
            {
                // Builds a fresh set from the map's values on every read. Callers can change it
                // without touching the map, but each read costs a full copy. The map getter
                // releases the lock before the copy is made.
                return new HashSet <PropertyExpression>(UserSearchPropertyMap.Values);
            }
        }

        /// <summary>
        /// Read by no other getter in this class, so the map and product tables keep their own
        /// copies of these keys rather than sharing this dictionary.
        /// </summary>
        public static Dictionary <string, PropertyExpression> ContentSearchPropertyMap
        {
            get
            {
                lock (_initLock)
                {
                    if (_contentSearchMappings == null)
                    {
                        InitializeContentSearchProperties();
                    }

                    return _contentSearchMappings;
                }
            }
        }

        public static HashSet <PropertyExpression> ContentSearchProperties
        {
            get
            {
                // The content table has 17 keys that each give a distinct SearchContentProperty
                // member, so this set is built from 17 values.
                return new HashSet <PropertyExpression>(ContentSearchPropertyMap.Values);
            }
        }

        public static Dictionary <string, PropertyExpression> GroupSearchPropertyMap
        {
            get
            {
                lock (_initLock)
                {
                    if (_groupSearchMappings == null)
                    {
                        InitializeGroupSearchMapping();
                    }

                    return _groupSearchMappings;
                }
            }
        }

        public static HashSet <PropertyExpression> GroupSearchProperties
        {
            get
            {
                // Equal values collapse into one set entry. "docauthor" and "doctitle" both read
                // SearchGroupProperty.Name, so this set can hold fewer entries than the group map
                // has keys.
                return new HashSet <PropertyExpression>(GroupSearchPropertyMap.Values);
            }
        }

        public static Dictionary <string, PropertyExpression> MapSearchPropertyMap
        {
            get
            {
                lock (_initLock)
                {
                    if (_mapSearchMappings == null)
                    {
                        InitializeMapSearchMapping();
                    }

                    return _mapSearchMappings;
                }
            }
        }

        public static HashSet <PropertyExpression> MapSearchProperties
        {
            get
            {
                return new HashSet <PropertyExpression>(MapSearchPropertyMap.Values);
            }
        }

        public static Dictionary <string, PropertyExpression> ProductSearchPropertyMap
        {
            get
            {
                lock (_initLock)
                {
                    if (_productSearchMappings == null)
                    {
                        InitializeProductSearchMapping();
                    }

                    return _productSearchMappings;
                }
            }
        }

        public static HashSet <PropertyExpression> ProductSearchProperties
        {
            get
            {
                // "edescription" and "description" both give SearchECommerceProperty.Description,
                // and "quicklink" and "doclastauthor" both give SearchECommerceProperty.QuickLink.
                // Equal values collapse, so this set can be smaller than the product map's key
                // count.
                return new HashSet <PropertyExpression>(ProductSearchPropertyMap.Values);
            }
        }

        /// <summary>
        /// Returns the same cached set on every read, unlike the other *Properties getters, so a
        /// change made by one caller is seen by all. The list is fixed and is not the union of the
        /// user and group tables. It includes SearchGroupProperty.ShortDescription and QuickLink,
        /// which no group key maps to. It leaves out entries such as SearchUserProperty.UserFriends
        /// and SearchGroupProperty.EmailAddress.
        /// </summary>
        public static HashSet <PropertyExpression> CommunitySearchProperties
        {
            get
            {
                lock (_initLock)
                {
                    if (_communitySearchProperties == null)
                    {
                        // The set is assigned before it is filled, inside the lock, so no caller
                        // reads it while it is being built.
                        _communitySearchProperties = new HashSet <PropertyExpression>();

                        // User properties come first. HashSet.Add ignores a value already present,
                        // so the order and any repeats among these calls do not change the result.
                        _communitySearchProperties.Add(SearchUserProperty.EmailAddress);
                        _communitySearchProperties.Add(SearchUserProperty.Tags);
                        _communitySearchProperties.Add(SearchUserProperty.DisplayName);
                        _communitySearchProperties.Add(SearchUserProperty.UserName);
                        _communitySearchProperties.Add(SearchUserProperty.FirstName);
                        _communitySearchProperties.Add(SearchUserProperty.LastName);
                        _communitySearchProperties.Add(SearchUserProperty.Type);
                        _communitySearchProperties.Add(SearchUserProperty.Id);
                        _communitySearchProperties.Add(SearchUserProperty.Language);
                        _communitySearchProperties.Add(SearchUserProperty.Avatar);
                        _communitySearchProperties.Add(SearchUserProperty.MapLongitude);
                        _communitySearchProperties.Add(SearchUserProperty.MapLatitude);
                        _communitySearchProperties.Add(SearchUserProperty.MapAddress);
                        _communitySearchProperties.Add(SearchUserProperty.HighlightedSummary);
                        _communitySearchProperties.Add(SearchUserProperty.Size);
                        _communitySearchProperties.Add(SearchUserProperty.DateModified);
                        _communitySearchProperties.Add(SearchUserProperty.PrivateProfile);

                        // Group properties follow, including Tags, Id, Avatar and
                        // HighlightedSummary. These are separate SearchGroupProperty members that
                        // sit beside the user entries of the same names.
                        _communitySearchProperties.Add(SearchGroupProperty.Tags);
                        _communitySearchProperties.Add(SearchGroupProperty.Name);
                        _communitySearchProperties.Add(SearchGroupProperty.Title);
                        _communitySearchProperties.Add(SearchGroupProperty.ShortDescription);
                        _communitySearchProperties.Add(SearchGroupProperty.LongDescription);
                        _communitySearchProperties.Add(SearchGroupProperty.Id);
                        _communitySearchProperties.Add(SearchGroupProperty.Avatar);
                        _communitySearchProperties.Add(SearchGroupProperty.HighlightedSummary);
                        _communitySearchProperties.Add(SearchGroupProperty.QuickLink);
                        _communitySearchProperties.Add(SearchGroupProperty.TaxonomyCategory);
                    }

                    return _communitySearchProperties;
                }
            }
        }

        /// <summary>
        /// Called only from ContentSearchPropertyMap, inside the lock. Dictionary.Add throws
        /// ArgumentException on a repeated key, so each key may appear once, though one value may
        /// sit under several keys.
        /// </summary>
        private static void InitializeContentSearchProperties()
        {
            _contentSearchMappings = new Dictionary <string, PropertyExpression>();

            _contentSearchMappings.Add("contentid64", SearchContentProperty.Id);
            _contentSearchMappings.Add("contentlanguage", SearchContentProperty.Language);
            _contentSearchMappings.Add("folderid64", SearchContentProperty.FolderId);
            _contentSearchMappings.Add("contenttype", SearchContentProperty.ContentType);
            _contentSearchMappings.Add("doctitle", SearchContentProperty.Title);
            _contentSearchMappings.Add("quicklink", SearchContentProperty.QuickLink);
            _contentSearchMappings.Add("taxcategory", SearchContentProperty.TaxonomyCategory);
            _contentSearchMappings.Add("path", SearchContentProperty.Path);
            _contentSearchMappings.Add("dockeywords", SearchContentProperty.Tags);
            _contentSearchMappings.Add("rank", SearchContentProperty.Rank);
            _contentSearchMappings.Add("characterization", SearchContentProperty.HighlightedSummary);
            _contentSearchMappings.Add("cmssize", SearchContentProperty.Size);
            _contentSearchMappings.Add("edescription", SearchContentProperty.Description);
            _contentSearchMappings.Add("doclastauthor", SearchContentProperty.Author);
            _contentSearchMappings.Add("datecreated", SearchContentProperty.DateCreated);
            _contentSearchMappings.Add("datemodified", SearchContentProperty.DateModified);
            _contentSearchMappings.Add("filename", SearchContentProperty.AssetVersion);
        }

        /// <summary>
        /// Repeats the 17 content pairs line for line and then adds the four map keys. Keep both
        /// lists in step by hand if a content key changes.
        /// </summary>
        private static void InitializeMapSearchMapping()
        {
            _mapSearchMappings = new Dictionary <string, PropertyExpression>();

            _mapSearchMappings.Add("contentid64", SearchContentProperty.Id);
            _mapSearchMappings.Add("contentlanguage", SearchContentProperty.Language);
            _mapSearchMappings.Add("folderid64", SearchContentProperty.FolderId);
            _mapSearchMappings.Add("contenttype", SearchContentProperty.ContentType);
            _mapSearchMappings.Add("doctitle", SearchContentProperty.Title);
            _mapSearchMappings.Add("quicklink", SearchContentProperty.QuickLink);
            _mapSearchMappings.Add("taxcategory", SearchContentProperty.TaxonomyCategory);
            _mapSearchMappings.Add("path", SearchContentProperty.Path);
            _mapSearchMappings.Add("dockeywords", SearchContentProperty.Tags);
            _mapSearchMappings.Add("rank", SearchContentProperty.Rank);
            _mapSearchMappings.Add("characterization", SearchContentProperty.HighlightedSummary);
            _mapSearchMappings.Add("cmssize", SearchContentProperty.Size);
            _mapSearchMappings.Add("edescription", SearchContentProperty.Description);
            _mapSearchMappings.Add("doclastauthor", SearchContentProperty.Author);
            _mapSearchMappings.Add("datecreated", SearchContentProperty.DateCreated);
            _mapSearchMappings.Add("datemodified", SearchContentProperty.DateModified);
            _mapSearchMappings.Add("filename", SearchContentProperty.AssetVersion);
            // These four keys are the only ones in this table that the content table does not
            // have.
            _mapSearchMappings.Add("maplongitude", SearchContentProperty.MapLongitude);
            _mapSearchMappings.Add("maplatitude", SearchContentProperty.MapLatitude);
            _mapSearchMappings.Add("mapaddress", SearchContentProperty.MapAddress);
            _mapSearchMappings.Add("mapdate", SearchContentProperty.MapDate);
        }

        /// <summary>
        /// Most keys also appear in the user table but resolve to SearchGroupProperty values. Some
        /// of them give unrelated-looking members, for example "edescription" gives Avatar and
        /// "foldername" gives Title.
        /// </summary>
        private static void InitializeGroupSearchMapping()
        {
            _groupSearchMappings = new Dictionary <string, PropertyExpression>();

            _groupSearchMappings.Add("docappname",      SearchGroupProperty.EmailAddress);
            _groupSearchMappings.Add("dockeywords",     SearchGroupProperty.Tags);
            _groupSearchMappings.Add("foldername",      SearchGroupProperty.Title);
            _groupSearchMappings.Add("docauthor",       SearchGroupProperty.Name);
            _groupSearchMappings.Add("doclastauthor",   SearchGroupProperty.LongDescription);
            _groupSearchMappings.Add("expirytype",      SearchGroupProperty.Type);
            _groupSearchMappings.Add("contentid64",     SearchGroupProperty.Id);
            _groupSearchMappings.Add("edescription",    SearchGroupProperty.Avatar);
            _groupSearchMappings.Add("taxcategory",     SearchGroupProperty.TaxonomyCategory);
            _groupSearchMappings.Add("characterization", SearchGroupProperty.HighlightedSummary);
            _groupSearchMappings.Add("cmssize", SearchGroupProperty.Size);
            _groupSearchMappings.Add("datemodified", SearchGroupProperty.DateModified);
            // "doctitle" resolves to the same SearchGroupProperty.Name as "docauthor", so either
            // key selects that property.
            _groupSearchMappings.Add("doctitle", SearchGroupProperty.Name);
        }

        /// <summary>
        /// Holds 20 keys. Several of them map to different members than in the content table, such
        /// as "folderid64" giving PrivateProfile and "contenttype" giving MembershipUser.
        /// </summary>
        private static void InitializeUserSearchMapping()
        {
            _userSearchMappings = new Dictionary <string, PropertyExpression>();

            _userSearchMappings.Add("docappname",       SearchUserProperty.EmailAddress);
            _userSearchMappings.Add("dockeywords",      SearchUserProperty.Tags);
            _userSearchMappings.Add("docsubject",       SearchUserProperty.DisplayName);
            _userSearchMappings.Add("foldername",       SearchUserProperty.UserName);
            _userSearchMappings.Add("docauthor",        SearchUserProperty.FirstName);
            _userSearchMappings.Add("doclastauthor",    SearchUserProperty.LastName);
            _userSearchMappings.Add("expirytype",       SearchUserProperty.Type);
            _userSearchMappings.Add("contentid64",      SearchUserProperty.Id);
            _userSearchMappings.Add("folderid64",       SearchUserProperty.PrivateProfile);
            _userSearchMappings.Add("contentlanguage",  SearchUserProperty.Language);
            _userSearchMappings.Add("edescription",     SearchUserProperty.Avatar);
            _userSearchMappings.Add("maplongitude",     SearchUserProperty.MapLongitude);
            _userSearchMappings.Add("maplatitude",      SearchUserProperty.MapLatitude);
            _userSearchMappings.Add("mapaddress",       SearchUserProperty.MapAddress);
            _userSearchMappings.Add("characterization", SearchUserProperty.HighlightedSummary);
            _userSearchMappings.Add("cmssize",          SearchUserProperty.Size);
            _userSearchMappings.Add("datemodified",     SearchUserProperty.DateModified);
            _userSearchMappings.Add("taxcategory",      SearchUserProperty.TaxonomyCategory);
            _userSearchMappings.Add("doctemplate", SearchUserProperty.UserFriends);
            _userSearchMappings.Add("contenttype",      SearchUserProperty.MembershipUser);
        }

        /// <summary>
        /// Holds 20 entries, all SearchContentProperty values, so sorting through this table always
        /// refers to content properties, even for user, group or product searches.
        /// </summary>
        private static void InitializeOrderMappings()
        {
            _orderMappings = new Dictionary <WebSearchOrder, PropertyExpression>();
            _orderMappings.Add(WebSearchOrder.CMSPath, SearchContentProperty.Path);
            _orderMappings.Add(WebSearchOrder.CMSSize, SearchContentProperty.Size);
            _orderMappings.Add(WebSearchOrder.ContentLanguage, SearchContentProperty.Language);
            _orderMappings.Add(WebSearchOrder.ContentType, SearchContentProperty.ContentType);
            _orderMappings.Add(WebSearchOrder.DateCreated, SearchContentProperty.DateCreated);
            _orderMappings.Add(WebSearchOrder.DateModified, SearchContentProperty.DateModified);
            // WebSearchOrder.Editor sorts by SearchContentProperty.Author.
            _orderMappings.Add(WebSearchOrder.Editor, SearchContentProperty.Author);
            _orderMappings.Add(WebSearchOrder.ExpiryDate, SearchContentProperty.ExpiryDate);
            _orderMappings.Add(WebSearchOrder.ExpiryType, SearchContentProperty.ExpiryType);
            _orderMappings.Add(WebSearchOrder.FolderId, SearchContentProperty.FolderId);
            _orderMappings.Add(WebSearchOrder.FolderName, SearchContentProperty.FolderName);
            _orderMappings.Add(WebSearchOrder.GoLiveDate, SearchContentProperty.GoLiveDate);
            _orderMappings.Add(WebSearchOrder.Id, SearchContentProperty.Id);
            _orderMappings.Add(WebSearchOrder.MapAddress, SearchContentProperty.MapAddress);
            _orderMappings.Add(WebSearchOrder.MapDate, SearchContentProperty.MapDate);
            _orderMappings.Add(WebSearchOrder.MapLatitude, SearchContentProperty.MapLatitude);
            _orderMappings.Add(WebSearchOrder.MapLongitude, SearchContentProperty.MapLongitude);
            _orderMappings.Add(WebSearchOrder.Rank, SearchContentProperty.Rank);
            _orderMappings.Add(WebSearchOrder.TaxCategory, SearchContentProperty.TaxonomyCategory);
            _orderMappings.Add(WebSearchOrder.Title, SearchContentProperty.Title);
        }

        /// <summary>
        /// Mixes the two property families. The id, language, type, map, taxonomy and date keys
        /// reuse SearchContentProperty members, and the rest, including "CMSSize", use
        /// SearchECommerceProperty members.
        /// </summary>
        private static void InitializeProductSearchMapping()
        {
            _productSearchMappings = new Dictionary <string, PropertyExpression>();

            _productSearchMappings.Add("contentid64",           SearchContentProperty.Id);
            _productSearchMappings.Add("contentlanguage",       SearchContentProperty.Language);
            // Here "folderid64" gives SearchECommerceProperty.CatalogNumber, not the FolderId it
            // gives in the content and map tables.
            _productSearchMappings.Add("folderid64",            SearchECommerceProperty.CatalogNumber);
            _productSearchMappings.Add("contenttype",           SearchContentProperty.ContentType);
            _productSearchMappings.Add("edescription",          SearchECommerceProperty.Description);
            _productSearchMappings.Add("doctitle",              SearchECommerceProperty.Title);
            _productSearchMappings.Add("quicklink",              SearchECommerceProperty.QuickLink);
            _productSearchMappings.Add("maplongitude", SearchContentProperty.MapLongitude);
            _productSearchMappings.Add("maplatitude", SearchContentProperty.MapLatitude);
            _productSearchMappings.Add("mapaddress", SearchContentProperty.MapAddress);
            _productSearchMappings.Add("mapdate", SearchContentProperty.MapDate);
            // Both "edescription" and this key resolve to SearchECommerceProperty.Description.
            _productSearchMappings.Add("description",           SearchECommerceProperty.Description);
            _productSearchMappings.Add("taxcategory",           SearchContentProperty.TaxonomyCategory);
            _productSearchMappings.Add("path",                  SearchECommerceProperty.PathCategory);
            _productSearchMappings.Add("eproducttype",          SearchECommerceProperty.ProductType);
            _productSearchMappings.Add("eskunumber",            SearchECommerceProperty.SkuNumber);
            _productSearchMappings.Add("eheight",               SearchECommerceProperty.Height);
            _productSearchMappings.Add("ewidth",                SearchECommerceProperty.Width);
            _productSearchMappings.Add("elength",               SearchECommerceProperty.Length);
            _productSearchMappings.Add("eweight",               SearchECommerceProperty.Weight);
            _productSearchMappings.Add("epurchased",            SearchECommerceProperty.Purchased);
            _productSearchMappings.Add("eimage",                SearchECommerceProperty.ImageUrl);
            _productSearchMappings.Add("ecurrencyid",           SearchECommerceProperty.CurrencyId);
            _productSearchMappings.Add("elistprice",            SearchECommerceProperty.ListPrice);
            _productSearchMappings.Add("esaleprice",            SearchECommerceProperty.SalePrice);
            _productSearchMappings.Add("rank",                  SearchECommerceProperty.Rank);
            _productSearchMappings.Add("ebuyable",              SearchECommerceProperty.Buyable);
            // "doclastauthor" resolves to the same SearchECommerceProperty.QuickLink as
            // "quicklink".
            _productSearchMappings.Add("doclastauthor",         SearchECommerceProperty.QuickLink);
            // With the case-sensitive comparer, a lookup of "cmssize", the spelling used in the
            // other tables, finds nothing here. Only "CMSSize", "DateCreated" and "DateModified"
            // spelled exactly like this match these three entries.
            _productSearchMappings.Add("CMSSize",               SearchECommerceProperty.Size);
            _productSearchMappings.Add("DateCreated", SearchContentProperty.DateCreated);
            _productSearchMappings.Add("DateModified", SearchContentProperty.DateModified);
            _productSearchMappings.Add("characterization", SearchECommerceProperty.HighlightedSummary);
        }
    }
}
