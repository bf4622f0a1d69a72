namespace Jallavik.WindowsServices.Core.Search
{
    using System;
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Xml.Serialization;

    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DesignerCategoryAttribute("code")]
    [XmlTypeAttribute(Namespace = "http://tempuri.org/")]
    public class MapResponseData
    {
        private double longitudeField;

        private double distanceField;

        private double latitudeField;

        private string metaInfoField;

        private string summaryField;

        private string quicklinkField;

        private string titleField;

        private string addressField;

        private string descriptionField;

        private string mapCategoriesField;

        private System.DateTime mapTimeField;

        public double Longitude
        {
            get
            {
                return this.longitudeField;
            }
            set
            {
                this.longitudeField = value;
            }
        }

        public double Distance
        {
            get
            {
                return this.distanceField;
            }
            set
            {
                this.distanceField = value;
            }
        }

        public double Latitude
        {
            get
            {
                return this.latitudeField;
            }
            set
            {
                this.latitudeField = value;
            }
        }

        public string MetaInfo
        {
            get
            {
                return this.metaInfoField;
            }
            set
            {
                this.metaInfoField = value;
            }
        }

        public string Summary
        {
            get
            {
                return this.summaryField;
            }
            set
            {
                this.summaryField = value;
            }
        }

        public string Quicklink
        {
            get
            {
                return this.quicklinkField;
            }
            set
            {
                this.quicklinkField = value;
            }
        }

        public string Title
        {
            get
            {
                return this.titleField;
            }
            set
            {
                this.titleField = value;
            }
        }

        public string Address
        {
            get
            {
                return this.addressField;
            }
            set
            {
                this.addressField = value;
            }
        }

        public string Description
        {
            get
            {
                return this.descriptionField;
            }
            set
            {
                this.descriptionField = value;
            }
        }

        public string MapCategories
        {
            get
            {
                return this.mapCategoriesField;
            }
            set
            {
                this.mapCategoriesField = value;
            }
        }

        public System.DateTime MapTime
        {
            get
            {
                return this.mapTimeField;
            }
            set
            {
                this.mapTimeField = value;
            }
        }
    }

    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DesignerCategoryAttribute("code")]
    [XmlTypeAttribute(Namespace = "http://tempuri.org/")]
    public class MetaData
    {

        private object metaDataValueField;

        private object metaDataValue2Field;

        private string metaNameField;

        private MetaOperator operatorField;

        private MetaComparer dataComparerField;

        private int precedenceField;

        public object MetaDataValue
        {
            get
            {
                return this.metaDataValueField;
            }
            set
            {
                this.metaDataValueField = value;
            }
        }

        public object MetaDataValue2
        {
            get
            {
                return this.metaDataValue2Field;
            }
            set
            {
                this.metaDataValue2Field = value;
            }
        }

        public string MetaName
        {
            get
            {
                return this.metaNameField;
            }
            set
            {
                this.metaNameField = value;
            }
        }

        public MetaOperator Operator
        {
            get
            {
                return this.operatorField;
            }
            set
            {
                this.operatorField = value;
            }
        }

        public MetaComparer DataComparer
        {
            get
            {
                return this.dataComparerField;
            }
            set
            {
                this.dataComparerField = value;
            }
        }

        public int Precedence
        {
            get
            {
                return this.precedenceField;
            }
            set
            {
                this.precedenceField = value;
            }
        }
    }

    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DesignerCategoryAttribute("code")]
    [XmlTypeAttribute(Namespace = "http://tempuri.org/")]
    [XmlIncludeAttribute(typeof(MapRequestData))]
    [XmlIncludeAttribute(typeof(SearchRequestData))]
    public class SearchRequestBase
    {
        private string searchTextField;

        private int maxResultsField;

        private long folderIDField;

        private bool recursiveField;

        private WebSearchOrder orderByField;

        private string customOrderByField;

        private WebSearchOrderByDirection orderDirectionField;

        private WebSearchType searchTypeField;

        private SearchForType searchObjectTypeField;

        private double[] weightsField;

        private int currentPageField;

        private int languageIDField;

        private int pageSizeField;

        private long userIdField;

        private bool enablePagingField;

        private string providerNameField;

        public string SearchText
        {
            get
            {
                return this.searchTextField;
            }
            set
            {
                this.searchTextField = value;
            }
        }

        public int MaxResults
        {
            get
            {
                return this.maxResultsField;
            }
            set
            {
                this.maxResultsField = value;
            }
        }

        public long FolderID
        {
            get
            {
                return this.folderIDField;
            }
            set
            {
                this.folderIDField = value;
            }
        }

        public bool Recursive
        {
            get
            {
                return this.recursiveField;
            }
            set
            {
                this.recursiveField = value;
            }
        }

        public WebSearchOrder OrderBy
        {
            get
            {
                return this.orderByField;
            }
            set
            {
                this.orderByField = value;
            }
        }

        public string CustomOrderBy
        {
            get
            {
                return this.customOrderByField;
            }
            set
            {
                this.customOrderByField = value;
            }
        }

        public WebSearchOrderByDirection OrderDirection
        {
            get
            {
                return this.orderDirectionField;
            }
            set
            {
                this.orderDirectionField = value;
            }
        }

        public WebSearchType SearchType
        {
            get
            {
                return this.searchTypeField;
            }
            set
            {
                this.searchTypeField = value;
            }
        }

        public SearchForType SearchObjectType
        {
            get
            {
                return this.searchObjectTypeField;
            }
            set
            {
                this.searchObjectTypeField = value;
            }
        }

        public double[] Weights
        {
            get
            {
                return this.weightsField;
            }
            set
            {
                this.weightsField = value;
            }
        }

        public int CurrentPage
        {
            get
            {
                return this.currentPageField;
            }
            set
            {
                this.currentPageField = value;
            }
        }

        public int LanguageID
        {
            get
            {
                return this.languageIDField;
            }
            set
            {
                this.languageIDField = value;
            }
        }

        public int PageSize
        {
            get
            {
                return this.pageSizeField;
            }
            set
            {
                this.pageSizeField = value;
            }
        }

        public long UserId
        {
            get
            {
                return this.userIdField;
            }
            set
            {
                this.userIdField = value;
            }
        }

        public bool EnablePaging
        {
            get
            {
                return this.enablePagingField;
            }
            set
            {
                this.enablePagingField = value;
            }
        }

        public string ProviderName
        {
            get
            {
                return this.providerNameField;
            }
            set
            {
                this.providerNameField = value;
            }
        }
    }

    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DesignerCategoryAttribute("code")]
    [XmlTypeAttribute(Namespace = "http://tempuri.org/")]
    [XmlIncludeAttribute(typeof(MapRequestData))]
    public class SearchRequestData : SearchRequestBase
    {
        private MetaData[] metaDataNameListField;

        private bool isUserBasicSearchField;

        private TaxonomyOperator taxOperatorField;

        private string customDirsField;

        private bool includeSuggestedResultsField;

        private bool searchSynonymsField;

        private bool friendsOnlyField;

        private WebSearchResultType searchReturnTypeField;

        private SearchDocumentType searchForField;

        private string categoryField;

        private string groupByField;

        private double currentLongitudeField;

        private double currentLatitudeField;

        public MetaData[] MetaDataNameList
        {
            get
            {
                return this.metaDataNameListField;
            }
            set
            {
                this.metaDataNameListField = value;
            }
        }

        public bool IsUserBasicSearch
        {
            get
            {
                return this.isUserBasicSearchField;
            }
            set
            {
                this.isUserBasicSearchField = value;
            }
        }

        public TaxonomyOperator TaxOperator
        {
            get
            {
                return this.taxOperatorField;
            }
            set
            {
                this.taxOperatorField = value;
            }
        }

        public string CustomDirs
        {
            get
            {
                return this.customDirsField;
            }
            set
            {
                this.customDirsField = value;
            }
        }

        public bool IncludeSuggestedResults
        {
            get
            {
                return this.includeSuggestedResultsField;
            }
            set
            {
                this.includeSuggestedResultsField = value;
            }
        }

        public bool SearchSynonyms
        {
            get
            {
                return this.searchSynonymsField;
            }
            set
            {
                this.searchSynonymsField = value;
            }
        }

        public bool FriendsOnly
        {
            get
            {
                return this.friendsOnlyField;
            }
            set
            {
                this.friendsOnlyField = value;
            }
        }

        public WebSearchResultType SearchReturnType
        {
            get
            {
                return this.searchReturnTypeField;
            }
            set
            {
                this.searchReturnTypeField = value;
            }
        }

        public SearchDocumentType SearchFor
        {
            get
            {
                return this.searchForField;
            }
            set
            {
                this.searchForField = value;
            }
        }

        public string Category
        {
            get
            {
                return this.categoryField;
            }
            set
            {
                this.categoryField = value;
            }
        }

        public string GroupBy
        {
            get
            {
                return this.groupByField;
            }
            set
            {
                this.groupByField = value;
            }
        }

        public double CurrentLongitude
        {
            get
            {
                return this.currentLongitudeField;
            }
            set
            {
                this.currentLongitudeField = value;
            }
        }

        public double CurrentLatitude
        {
            get
            {
                return this.currentLatitudeField;
            }
            set
            {
                this.currentLatitudeField = value;
            }
        }
    }

    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DesignerCategoryAttribute("code")]
    [XmlTypeAttribute(Namespace = "http://tempuri.org/")]
    public class MapRequestData : SearchRequestData
    {
    }

    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DesignerCategoryAttribute("code")]
    [XmlTypeAttribute(Namespace = "http://tempuri.org/")]
    public class SearchResponseData
    {

        private string characterizationField;

        private System.DateTime dateCreatedField;

        private System.DateTime dateModifiedField;

        private long contentIDField;

        private int contentLanguageField;

        private long folderIDField;

        private int contentTypeField;

        private string quickLinkField;

        private string summaryField;

        private string lastAuthorField;

        private string titleField;

        private long sizeField;

        private string categoryField;

        private string fileImageField;

        private string filePathField;

        private string imageIconField;

        public string Characterization
        {
            get
            {
                return this.characterizationField;
            }
            set
            {
                this.characterizationField = value;
            }
        }

        public System.DateTime DateCreated
        {
            get
            {
                return this.dateCreatedField;
            }
            set
            {
                this.dateCreatedField = value;
            }
        }

        public System.DateTime DateModified
        {
            get
            {
                return this.dateModifiedField;
            }
            set
            {
                this.dateModifiedField = value;
            }
        }

        public long ContentID
        {
            get
            {
                return this.contentIDField;
            }
            set
            {
                this.contentIDField = value;
            }
        }

        public int ContentLanguage
        {
            get
            {
                return this.contentLanguageField;
            }
            set
            {
                this.contentLanguageField = value;
            }
        }

        public long FolderID
        {
            get
            {
                return this.folderIDField;
            }
            set
            {
                this.folderIDField = value;
            }
        }

        public int ContentType
        {
            get
            {
                return this.contentTypeField;
            }
            set
            {
                this.contentTypeField = value;
            }
        }

        public string QuickLink
        {
            get
            {
                return this.quickLinkField;
            }
            set
            {
                this.quickLinkField = value;
            }
        }

        public string Summary
        {
            get
            {
                return this.summaryField;
            }
            set
            {
                this.summaryField = value;
            }
        }

        public string LastAuthor
        {
            get
            {
                return this.lastAuthorField;
            }
            set
            {
                this.lastAuthorField = value;
            }
        }

        public string Title
        {
            get
            {
                return this.titleField;
            }
            set
            {
                this.titleField = value;
            }
        }

        public long Size
        {
            get
            {
                return this.sizeField;
            }
            set
            {
                this.sizeField = value;
            }
        }

        public string Category
        {
            get
            {
                return this.categoryField;
            }
            set
            {
                this.categoryField = value;
            }
        }

        public string FileImage
        {
            get
            {
                return this.fileImageField;
            }
            set
            {
                this.fileImageField = value;
            }
        }

        public string FilePath
        {
            get
            {
                return this.filePathField;
            }
            set
            {
                this.filePathField = value;
            }
        }

        public string ImageIcon
        {
            get
            {
                return this.imageIconField;
            }
            set
            {
                this.imageIconField = value;
            }
        }
    }
}
