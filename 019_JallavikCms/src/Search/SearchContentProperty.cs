namespace Jallavik.Cms.Search
{
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// EMF property expressions for the content search index.
    /// </summary>
    public static class SearchContentProperty
    {
        /// <summary>
        /// Defines the name of the property for the content id.
        /// </summary>
        private const string ContentIdPropertyName = "contentid";

        /// <summary>
        /// Defines the name of the property for the content language.
        /// </summary>
        private const string ContentLanguagePropertyName = "contentlanguage";

        /// <summary>
        /// Defines the name of the property for the folder id.
        /// </summary>
        private const string FolderIdPropertyName = "folderid";

        /// <summary>
        /// Defines the name of the property for the content type.
        /// </summary>
        private const string ContentTypePropertyName = "contenttype1";

        /// <summary>
        /// Defines the name of the property for the content sub type.
        /// </summary>
        private const string ContentSubTypePropertyName = "contentsubtype";

        /// <summary>
        /// Defines the name of the property for the title.
        /// </summary>
        private const string TitlePropertyName = "title";

        /// <summary>
        /// Defines the name of the property for the quicklink.
        /// </summary>
        private const string QuickLinkPropertyName = "quicklink";

        /// <summary>
        /// Defines the name of the property for the taxonomy category.
        /// </summary>
        private const string TaxonomyCategoryPropertyName = "taxonomycategory";

        /// <summary>
        /// Defines the name of the property for the pat.
        /// </summary>
        private const string PathPropertyName = "path";

        /// <summary>
        /// Defines the name of the property for the tags.
        /// </summary>
        private const string TagsPropertyName = "tags";

        /// <summary>
        /// Defines the name of the property for the rank.
        /// </summary>
        private const string RankPropertyName = "rank";

        /// <summary>
        /// Defines the name of the property for the hit highlighted summary.
        /// </summary>
        private const string HighlightedSummaryPropertyName = "hithighlightedsummary";

        /// <summary>
        /// Defines the name of the property for the size.
        /// </summary>
        private const string SizePropertyName = "size";

        /// <summary>
        /// Defines the name of the property for the description.
        /// </summary>
        private const string DescriptionPropertyName = "description";

        /// <summary>
        /// Defines the name of the property for the author.
        /// </summary>
        private const string AuthorPropertyName = "cmsauthor";

        /// <summary>
        /// Defines the name of the property for the date created.
        /// </summary>
        private const string DateCreatedPropertyName = "datecreated";

        /// <summary>
        /// Defines the name of the property for the date modified.
        /// </summary>
        private const string DateModifiedPropertyName = "datemodified";

        /// <summary>
        /// Defines the name of the property for the xml configuration id.
        /// </summary>
        private const string XmlConfigIdPropertyName = "xmlconfigid";

        /// <summary>
        /// Defines the name of the property for the expiration date.
        /// </summary>
        private const string ExpiryDatePropertyName = "expirydate";

        /// <summary>
        /// Defines the name of the property for the expiration type.
        /// </summary>
        private const string ExpiryTypePropertyName = "expirytype";

        /// <summary>
        /// Defines the name of the property for the folder name.
        /// </summary>
        private const string FolderNamePropertyName = "foldername";

        /// <summary>
        /// Defines the name of the property for the go live date.
        /// </summary>
        private const string GoLiveDatePropertyName = "golivedate";

        /// <summary>
        /// Defines the name of the property for the map address.
        /// </summary>
        private const string MapAddressPropertyName = "mapaddress";

        /// <summary>
        /// Defines the name of the property for the map date.
        /// </summary>
        private const string MapDatePropertyName = "mapdate";

        /// <summary>
        /// Defines the name of the property for the map longitude.
        /// </summary>
        private const string MapLongitudePropertyName = "maplongitude";

        /// <summary>
        /// Defines the name of the property for the map latitude.
        /// </summary>
        private const string MapLatitudePropertyName = "maplatitude";

        /// <summary>
        /// Defines the name of the property for the folder path.
        /// </summary>
        private const string FolderPathPropertyName = "foldernamepath";

        /// <summary>
        /// Defines the name of the property for the folder id path.
        /// </summary>
        private const string FolderIdPathPropertyName = "folderidpath";

        /// <summary>
        /// Defines the name of the property for the private flag.
        /// </summary>
        private const string PrivatePropertyName = "private";

        /// <summary>
        /// Defines the name of the property for the version number.
        /// </summary>
        private const string AssetVersionPropertyName = "assetversion";

        /// <summary>
        /// Defines the name of the property for the site id.
        /// </summary>
        private const string SiteIdPropertyName = "parentsiteid";

        /// <summary>
        /// Defines the property for the id.
        /// </summary>
        private static IntegerPropertyExpression idProperty;

        /// <summary>
        /// Defines the property for the content language.
        /// </summary>
        private static IntegerPropertyExpression contentLanguageProperty;

        /// <summary>
        /// Defines the property for the folder id.
        /// </summary>
        private static IntegerPropertyExpression folderIdProperty;

        /// <summary>
        /// Defines the property for the content type.
        /// </summary>
        private static IntegerPropertyExpression contentTypeProperty;

        /// <summary>
        /// Defines the property for the content sub type.
        /// </summary>
        private static IntegerPropertyExpression contentSubTypeProperty;

        /// <summary>
        /// Defines the property for the title.
        /// </summary>
        private static StringPropertyExpression titleProperty;

        /// <summary>
        /// Defines the property for the quicklink.
        /// </summary>
        private static StringPropertyExpression quickLinkProperty;

        /// <summary>
        /// Defines the property for the taxonomy category.
        /// </summary>
        private static StringPropertyExpression taxonomyCategoryProperty;

        /// <summary>
        /// Defines the property for the path.
        /// </summary>
        private static StringPropertyExpression pathProperty;

        /// <summary>
        /// Defines the property for the tags.
        /// </summary>
        private static StringPropertyExpression tagsProperty;

        /// <summary>
        /// Defines the property for the rank.
        /// </summary>
        private static IntegerPropertyExpression rankProperty =
            PropertyExpression.CreateRankProperty();

        /// <summary>
        /// Defines the property for the hit highlighted summary.
        /// </summary>
        private static StringPropertyExpression characterizationProperty;

        /// <summary>
        /// Defines the property for the size.
        /// </summary>
        private static IntegerPropertyExpression sizeProperty;

        /// <summary>
        /// Defines the property for the description.
        /// </summary>
        private static StringPropertyExpression descriptionProperty;

        /// <summary>
        /// Defines the property for the author.
        /// </summary>
        private static StringPropertyExpression authorProperty;

        /// <summary>
        /// Defines the property for the date created.
        /// </summary>
        private static DatePropertyExpression dateCreatedProperty;

        /// <summary>
        /// Defines the property for the date modified.
        /// </summary>
        private static DatePropertyExpression dateModifiedProperty;

        /// <summary>
        /// Defines the property for the xml configuration id.
        /// </summary>
        private static IntegerPropertyExpression xmlConfigIdProperty;

        /// <summary>
        /// Defines the property for the expiration date.
        /// </summary>
        private static DatePropertyExpression expiryDateProperty;

        /// <summary>
        /// Defines the property for the expiration type.
        /// </summary>
        private static IntegerPropertyExpression expiryTypeProperty;

        /// <summary>
        /// Defines the property for the folder name.
        /// </summary>
        private static StringPropertyExpression folderNameProperty;

        /// <summary>
        /// Defines the name of the property for the go live date.
        /// </summary>
        private static DatePropertyExpression goLiveDateProperty;

        /// <summary>
        /// Defines the name of the property for the map address.
        /// </summary>
        private static StringPropertyExpression mapAddressProperty;

        /// <summary>
        /// Defines the property for the map date.
        /// </summary>
        private static DatePropertyExpression mapDateProperty;

        /// <summary>
        /// Defines the property for the map longitude.
        /// </summary>
        private static DecimalPropertyExpression mapLongitudeProperty;

        /// <summary>
        /// Defines the property for the map latitude.
        /// </summary>
        private static DecimalPropertyExpression mapLatitudeProperty;

        /// <summary>
        /// Defines the property for the folder path.
        /// </summary>
        private static StringPropertyExpression folderPathProperty;

        /// <summary>
        /// Defines the property for the folder id path.
        /// </summary>
        private static StringPropertyExpression folderIdPathProperty;

        /// <summary>
        /// Defines the property for the private flag.
        /// </summary>
        private static BooleanPropertyExpression privateProperty;

        /// <summary>
        /// Defines the property for the version number.
        /// </summary>
        private static StringPropertyExpression assetVersionProperty;

        /// <summary>
        /// Defines the property for the site id.
        /// </summary>
        private static IntegerPropertyExpression siteIdProperty;

        /// <summary>
        /// Gets the property for the id.
        /// </summary>
        public static IntegerPropertyExpression Id
        {
            // Built on first read and cached in a static field, so every caller after that gets
            // the same instance. The null check and the assignment are not locked, so two threads
            // reading at the same moment may each build an instance and one of them is dropped.
            get
            {
                // Only a null field triggers creation. Nothing in this class ever resets a field
                // once it is set.
                if (idProperty == null)
                {
                    // Core category and the index field name "contentid". The property name is
                    // "Id", but the index field it maps to is the content id.
                    idProperty = PropertyExpression.CreateIntegerProperty(
                        ContentIdPropertyName, PropertyCategory.Core);
                }

                return idProperty;
            }
        }

        /// <summary>
        /// Gets the property for the content language.
        /// </summary>
        public static IntegerPropertyExpression Language
        {
            get
            {
                // Same lazy pattern as Id. The index field is "contentlanguage", typed as an
                // integer and not as a culture string.
                if (contentLanguageProperty == null)
                {
                    contentLanguageProperty = PropertyExpression.CreateIntegerProperty(
                        ContentLanguagePropertyName, PropertyCategory.Core);
                }

                return contentLanguageProperty;
            }
        }

        /// <summary>
        /// Gets the property for the folder id.
        /// </summary>
        public static IntegerPropertyExpression FolderId
        {
            get
            {
                if (folderIdProperty == null)
                {
                    folderIdProperty = PropertyExpression.CreateIntegerProperty(
                        FolderIdPropertyName, PropertyCategory.Core);
                }

                return folderIdProperty;
            }
        }

        /// <summary>
        /// Gets the property for the content type.
        /// </summary>
        public static IntegerPropertyExpression ContentType
        {
            get
            {
                if (contentTypeProperty == null)
                {
                    // The index field name is "contenttype1", not "contenttype". Queries against
                    // this property only match the index while that exact name is kept.
                    contentTypeProperty = PropertyExpression.CreateIntegerProperty(
                        ContentTypePropertyName, PropertyCategory.Core);
                }

                return contentTypeProperty;
            }
        }

        /// <summary>
        /// Gets the property for the content sub type.
        /// </summary>
        public static IntegerPropertyExpression ContentSubType
        {
            get
            {
                if (contentSubTypeProperty == null)
                {
                    contentSubTypeProperty = PropertyExpression.CreateIntegerProperty(
                        ContentSubTypePropertyName, PropertyCategory.Core);
                }

                return contentSubTypeProperty;
            }
        }

        /// <summary>
        /// Gets the property for the title.
        /// </summary>
        public static StringPropertyExpression Title
        {
            get
            {
                if ((object)titleProperty == null)
                {
                    // Unlike most properties here, Title is created without a PropertyCategory
                    // argument. Its category is whatever the single-argument CreateStringProperty
                    // applies.
                    titleProperty = PropertyExpression.CreateStringProperty(TitlePropertyName);
                }

                return titleProperty;
            }
        }

        /// <summary>
        /// Gets the property for the quicklink.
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
        /// Gets the property for the taxonomy category.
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
        /// Gets the property for the path.
        /// </summary>
        public static StringPropertyExpression Path
        {
            get
            {
                if ((object)pathProperty == null)
                {
                    // Path, like Title, Size and HighlightedSummary, passes no category. Keep that
                    // difference in mind when adding category-based filtering.
                    pathProperty = PropertyExpression.CreateStringProperty(PathPropertyName);
                }

                return pathProperty;
            }
        }

        /// <summary>
        /// Gets the property for the tags.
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
        /// Gets the property for the rank.
        /// </summary>
        public static IntegerPropertyExpression Rank
        {
            get
            {
                // rankProperty already has a field initializer, so this branch only runs if the
                // field were later set back to null.
                if (rankProperty == null)
                {
                    // Rank is the only property built by CreateRankProperty, not by a name
                    // constant. The RankPropertyName constant is not passed here.
                    rankProperty = PropertyExpression.CreateRankProperty();
                }

                return rankProperty;
            }
        }

        /// <summary>
        /// Gets the property for the hit highlighted summary.
        /// </summary>
        public static StringPropertyExpression HighlightedSummary
        {
            get
            {
                // The backing field is named characterizationProperty, but it holds the
                // "hithighlightedsummary" index field.
                if ((object)characterizationProperty == null)
                {
                    characterizationProperty =
                        PropertyExpression.CreateStringProperty(HighlightedSummaryPropertyName);
                }

                return characterizationProperty;
            }
        }

        /// <summary>
        /// Gets the property for the size.
        /// </summary>
        public static IntegerPropertyExpression Size
        {
            get
            {
                if (sizeProperty == null)
                {
                    // Size is an integer property with no category argument, unlike the other
                    // integer properties, which are Core.
                    sizeProperty = PropertyExpression.CreateIntegerProperty(SizePropertyName);
                }

                return sizeProperty;
            }
        }

        /// <summary>
        /// Gets the property for the description.
        /// </summary>
        public static StringPropertyExpression Description
        {
            get
            {
                if ((object)descriptionProperty == null)
                {
                    descriptionProperty =
                        PropertyExpression.CreateStringProperty(DescriptionPropertyName, PropertyCategory.Core);
                }

                return descriptionProperty;
            }
        }

        /// <summary>
        /// Gets the property for the author.
        /// </summary>
        public static StringPropertyExpression Author
        {
            get
            {
                if ((object)authorProperty == null)
                {
                    // Maps to "cmsauthor", not "author". Renaming the constant would break
                    // matching against the index.
                    authorProperty = PropertyExpression.CreateStringProperty(AuthorPropertyName, PropertyCategory.Core);
                }

                return authorProperty;
            }
        }

        /// <summary>
        /// Gets the property for the date created.
        /// </summary>
        public static DatePropertyExpression DateCreated
        {
            get
            {
                if (dateCreatedProperty == null)
                {
                    dateCreatedProperty = PropertyExpression.CreateDateProperty(DateCreatedPropertyName, PropertyCategory.Core);
                }

                return dateCreatedProperty;
            }
        }

        /// <summary>
        /// Gets the property for the date modified.
        /// </summary>
        public static DatePropertyExpression DateModified
        {
            get
            {
                if (dateModifiedProperty == null)
                {
                    dateModifiedProperty =  PropertyExpression.CreateDateProperty(DateModifiedPropertyName, PropertyCategory.Core);
                }

                return dateModifiedProperty;
            }
        }

        /// <summary>
        /// Gets the property for the xml configuration id.
        /// </summary>
        public static IntegerPropertyExpression XmlConfigId
        {
            get
            {
                if (xmlConfigIdProperty == null)
                {
                    // xmlconfigid is kept as an integer property. Comparisons against it must use
                    // integer values.
                    xmlConfigIdProperty =  PropertyExpression.CreateIntegerProperty(
                        XmlConfigIdPropertyName,
                        PropertyCategory.Core);
                }

                return xmlConfigIdProperty;
            }
        }

        /// <summary>
        /// Gets the property for the expiration type.
        /// </summary>
        public static IntegerPropertyExpression ExpiryType
        {
            get
            {
                if (expiryTypeProperty == null)
                {
                    expiryTypeProperty = PropertyExpression.CreateIntegerProperty(
                        ExpiryTypePropertyName, PropertyCategory.Core);
                }

                return expiryTypeProperty;
            }
        }

        /// <summary>
        /// Gets the property for the expiration date.
        /// </summary>
        public static DatePropertyExpression ExpiryDate
        {
            get
            {
                if (expiryDateProperty == null)
                {
                    expiryDateProperty = PropertyExpression.CreateDateProperty(
                        ExpiryDatePropertyName, PropertyCategory.Core);
                }

                return expiryDateProperty;
            }
        }

        /// <summary>
        /// Gets the property for the folder name.
        /// </summary>
        public static StringPropertyExpression FolderName
        {
            get
            {
                if ((object)folderNameProperty == null)
                {
                    folderNameProperty = PropertyExpression.CreateStringProperty(FolderNamePropertyName, PropertyCategory.Core);
                }

                return folderNameProperty;
            }
        }

        /// <summary>
        /// Gets the property for the go live date.
        /// </summary>
        public static DatePropertyExpression GoLiveDate
        {
            get
            {
                if (goLiveDateProperty == null)
                {
                    goLiveDateProperty = PropertyExpression.CreateDateProperty(
                        GoLiveDatePropertyName, PropertyCategory.Core);
                }

                return goLiveDateProperty;
            }
        }

        /// <summary>
        /// Gets the property for the map date.
        /// </summary>
        public static DatePropertyExpression MapDate
        {
            get
            {
                if (mapDateProperty == null)
                {
                    mapDateProperty = PropertyExpression.CreateDateProperty(
                        MapDatePropertyName, PropertyCategory.Core);
                }

                return mapDateProperty;
            }
        }

        /// <summary>
        /// Gets the property for the map longitude.
        /// </summary>
        public static DecimalPropertyExpression MapLongitude
        {
            get
            {
                if (mapLongitudeProperty == null)
                {
                    // Longitude and latitude are decimal properties, so range comparisons on them
                    // are numeric rather than textual.
                    mapLongitudeProperty = PropertyExpression.CreateDecimalProperty(MapLongitudePropertyName, PropertyCategory.Core);
                }

                return mapLongitudeProperty;
            }
        }

        /// <summary>
        /// Gets the property for the map latitude.
        /// </summary>
        public static DecimalPropertyExpression MapLatitude
        {
            get
            {
                if (mapLatitudeProperty == null)
                {
                    mapLatitudeProperty = PropertyExpression.CreateDecimalProperty(MapLatitudePropertyName, PropertyCategory.Core);
                }

                return mapLatitudeProperty;
            }
        }

        /// <summary>
        /// Gets the property for the map address.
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
        /// Gets the property for the folder path.
        /// </summary>
        public static StringPropertyExpression FolderPath
        {
            get
            {
                if ((object)folderPathProperty == null)
                {
                    // Folder path ("foldernamepath") and folder id path ("folderidpath") are both
                    // strings, even though the second one holds ids.
                    folderPathProperty = PropertyExpression.CreateStringProperty(FolderPathPropertyName, PropertyCategory.Core);
                }

                return folderPathProperty;
            }
        }

        /// <summary>
        /// Gets the property for the folder id path.
        /// </summary>
        public static StringPropertyExpression FolderIdPath
        {
            get
            {
                if ((object)folderIdPathProperty == null)
                {
                    folderIdPathProperty = PropertyExpression.CreateStringProperty(FolderIdPathPropertyName, PropertyCategory.Core);
                }

                return folderIdPathProperty;
            }
        }

        /// <summary>
        /// Gets the property for the private flag.
        /// </summary>
        public static BooleanPropertyExpression Private
        {
            get
            {
                if (privateProperty == null)
                {
                    // Private is the only Boolean property in this class.
                    privateProperty =  PropertyExpression.CreateBooleanProperty(PrivatePropertyName, PropertyCategory.Core);
                }

                return privateProperty;
            }
        }

        /// <summary>
        /// Gets the property for the version number.
        /// </summary>
        public static StringPropertyExpression AssetVersion
        {
            get
            {
                if ((object)assetVersionProperty == null)
                {
                    // The asset version is indexed as a string, so ordering on it is textual. For
                    // example, "10" sorts before "9".
                    assetVersionProperty =  PropertyExpression.CreateStringProperty(AssetVersionPropertyName, PropertyCategory.Core);
                }

                return assetVersionProperty;
            }
        }

        /// <summary>
        /// Gets the property for the site id.
        /// </summary>
        public static IntegerPropertyExpression SiteId
        {
            get
            {
                if (siteIdProperty == null)
                {
                    // The property is named SiteId, but it maps to the "parentsiteid" index field.
                    siteIdProperty = PropertyExpression.CreateIntegerProperty(SiteIdPropertyName, PropertyCategory.Core);
                }

                return siteIdProperty;
            }
        }
    }
}
