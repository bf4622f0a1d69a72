/*
 * Lists taxonomy items from a SQL view, picking the view by preview mode and whether recursive
 * children are wanted. GetList adjusts the criteria first: it may force the sort direction, switch
 * to a recursive view with a remapped column map, and add a required content-language filter for
 * content items. It then has the criteria build the SqlCommand and runs it through the lazily
 * created data provider. Each row of the first result set becomes a TaxonomyItemData, and the
 * second result set supplies the total record count. The criteria object is changed in place, so
 * callers see the forced direction, the required filter group and TotalRecords afterwards.
 */
namespace Jallavik.Cms.BusinessObjects.Organization.DataIO
{
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using Common;
    using Contracts.DataProvider;
    using DataProvider;
    using Jallavik.Cms.DataIO;

    /// <summary>
    /// Encapsulates DB operations for Taxonomies
    /// </summary>
    ///
    internal class TaxonomyItemManagerDal : BaseBusinessDal
    {
        /// <summary>
        /// Stores View used to return tax items
        /// </summary>
        const string View_TaxonomyList = "cms_TaxonomyItemListView";

        /// <summary>
        /// Stores Preview View used to return tax items
        /// </summary>
        const string View_TaxonomyListPreview = "cms_TaxonomyItemPreviewListView";

        /// <summary>
        /// Stores View used to return tax items
        /// </summary>
        const string View_TaxonomyRecursiveList = "cms_TaxonomyItemRecursiveListView";

        /// <summary>
        /// Stores View used to return tax items
        /// </summary>
        const string View_TaxonomyRecursiveListPreview = "cms_TaxonomyItemRecursivePreviewListView";

        /// <summary>
        /// Set only by the internal constructor; otherwise it stays null until the dataProvider
        /// property first runs.
        /// </summary>
        private Contracts.DataProvider.IDataProvider _dataProvider;
        private Contracts.DataProvider.IDataProvider dataProvider
        {
            get
            {
                // A provider passed in through the internal constructor is kept; only when none
                // was given is a SqlDataProvider built from the request's connection string, once
                // per instance.
                if (_dataProvider == null)
                {
                    _dataProvider = new SqlDataProvider(RequestInformation.ConnectionString);
                }
                return _dataProvider;
            }
        }

        /// <summary>
        /// Prevent Default Access to the constructor
        /// </summary>
        private TaxonomyItemManagerDal():base(null)
        { 
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="requestInformation"> </param>
        ///
        public TaxonomyItemManagerDal(EkRequestInformation requestInformation) :
            base(requestInformation)
        {
        }

        /// <summary>
        /// Supplies the provider directly, so the dataProvider property never creates its own
        /// SqlDataProvider.
        /// </summary>
        internal TaxonomyItemManagerDal(IDataProvider dataProvider, EkRequestInformation req)
            : base(req)
        {
            this._dataProvider = dataProvider;
        }

        /// <summary>
        /// Gets the taxonomy items matching the specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>List&lt;TaxonomyItemData&gt;.</returns>
        public List<TaxonomyItemData> GetList(Jallavik.Cms.Organization.TaxonomyItemCriteria criteria)
        {
            // Filled inside the reader callback below, which captures this list.
            List<TaxonomyItemData> resultList = new List<TaxonomyItemData>();

            // GetColumnMap returns a new dictionary on each call, so the recursive-view edits
            // below affect only this query.
            Dictionary<Jallavik.Cms.Organization.TaxonomyItemProperty, string> colMap = GetColumnMap();
            string tableOrViewName = RequestInformation.PreviewMode ? View_TaxonomyListPreview : View_TaxonomyList;

            // Ordering by ReferenceOrder always becomes descending, overwriting whatever direction
            // the caller set.
            if (criteria.OrderByField == Jallavik.Cms.Organization.TaxonomyItemProperty.ReferenceOrder)
            {
                criteria.OrderByDirection = Common.EkEnumeration.OrderByDirection.Descending;
            }

            // The recursive view is used only when both the recursive flag and a ParentId filter
            // are present. ParentId is pointed at parent_taxonomy_id so the filter matches the
            // parent, and TaxonomyId is newly mapped to taxonomy_id; Add succeeds because the base
            // map has no TaxonomyId key.
            if (criteria.ReturnRecursiveChildren && criteria.FindFieldFilter(Jallavik.Cms.Organization.TaxonomyItemProperty.ParentId) != null)
            {
                tableOrViewName = RequestInformation.PreviewMode ? View_TaxonomyRecursiveListPreview : View_TaxonomyRecursiveList;
                colMap[Jallavik.Cms.Organization.TaxonomyItemProperty.ParentId] = "parent_taxonomy_id";
                colMap.Add(Jallavik.Cms.Organization.TaxonomyItemProperty.TaxonomyId, "taxonomy_id");
            }

            CriteriaFilter<Jallavik.Cms.Organization.TaxonomyItemProperty> itemTypeFilter = criteria.FindFieldFilter(Jallavik.Cms.Organization.TaxonomyItemProperty.ItemType);
            // Applies only to content items with no explicit ContentLanguage filter, and replaces
            // any RequiredFilterGroup the caller had set.
            if (itemTypeFilter != null && (Common.EkEnumeration.TaxonomyItemType)itemTypeFilter.Value == Common.EkEnumeration.TaxonomyItemType.Content && criteria.FindFieldFilter(Jallavik.Cms.Organization.TaxonomyItemProperty.ContentLanguage) == null)
            {
                criteria.RequiredFilterGroup = new CriteriaFilterGroup<Jallavik.Cms.Organization.TaxonomyItemProperty>();
                // A request language of 0 means the default language, -1 adds no language filter,
                // and any other value is used as is; for example 1033 yields
                // taxonomy_item_language equal to 1033 through the column map.
                if (RequestInformation.ContentLanguage == 0)
                {
                    criteria.RequiredFilterGroup.AddFilter(
                                            Jallavik.Cms.Organization.TaxonomyItemProperty.ContentLanguage,
                                            CriteriaFilterOperator.EqualTo,
                                            RequestInformation.DefaultContentLanguage);
                }
                else if (RequestInformation.ContentLanguage != -1)
                {
                    criteria.RequiredFilterGroup.AddFilter(
                                            Jallavik.Cms.Organization.TaxonomyItemProperty.ContentLanguage,
                                            CriteriaFilterOperator.EqualTo,
                                            RequestInformation.ContentLanguage);
                }
            }

            SqlCommand sqlCommand = new SqlCommand();
            criteria.PopulateCommand(sqlCommand, colMap, tableOrViewName);
            // The command must return two result sets: the item rows, then a set whose first
            // column of the first row is the total count stored in PagingInfo.TotalRecords.
            dataProvider.Execute(sqlCommand, dataReader =>
            {
                while (dataReader.Read())
                {
                    resultList.Add(GetTaxonomyItemDataFromReader(dataReader));
                }
                dataReader.NextResult();
                dataReader.Read();
                criteria.PagingInfo.TotalRecords = dataReader.GetInt32(0);
            });
            return resultList;
        }

        /// <summary>
        /// Converts the reader's current row using the Common.EkFunctions read helpers; taxonomy_id
        /// fills both Id and TaxonomyId.
        /// </summary>
        private TaxonomyItemData GetTaxonomyItemDataFromReader(IDataReader reader)
        {
            TaxonomyItemData returnValue = new TaxonomyItemData();
            returnValue.Id = Common.EkFunctions.ReadDbLong(reader["taxonomy_id"]);
            returnValue.TaxonomyTitle = Common.EkFunctions.ReadDbString(reader["taxonomy_name"]);
            returnValue.ItemId = Common.EkFunctions.ReadDbLong(reader["taxonomy_item_id"]);
            returnValue.ItemLanguageId = Common.EkFunctions.ReadDbWholeNumber(reader["taxonomy_item_language"]);
            // The stored whole number is cast directly to the enum, with no range check.
            returnValue.ItemType = (Common.EkEnumeration.TaxonomyItemType)Common.EkFunctions.ReadDbWholeNumber(reader["taxonomy_item_type"]);
            returnValue.AddedByUserId = Common.EkFunctions.ReadDbLong(reader["taxonomy_item_added_user"]);
            returnValue.DateModified = Common.EkFunctions.ReadDbDate(reader["taxonomy_item_date_modified"]);
            returnValue.DateCreated = Common.EkFunctions.ReadDbDate(reader["taxonomy_item_date_created"]);
            returnValue.Title = Common.EkFunctions.ReadDbString(reader["title"]);
            returnValue.TaxonomyLanguageId = Common.EkFunctions.ReadDbWholeNumber(reader["taxonomy_language_id"]);
            returnValue.TaxonomyId = Common.EkFunctions.ReadDbLong(reader["taxonomy_id"]);
            returnValue.ContentType = Common.EkFunctions.ReadDbString(reader["contenttype"]);
            // Same direct cast for the content subtype.
            returnValue.ContentSubType = (Common.EkEnumeration.CMSContentSubtype)Common.EkFunctions.ReadDbWholeNumber(reader["contentsubtype"]);
            return returnValue;
        }

        /// <summary>
        /// Maps each criteria property to the view column that PopulateCommand filters and sorts
        /// on. In the flat views ParentId is taxonomy_id, and ContentLanguage is the item's
        /// language column rather than the taxonomy's own language column.
        /// </summary>
        private Dictionary<Jallavik.Cms.Organization.TaxonomyItemProperty, string> GetColumnMap()
        {
            return new Dictionary<Jallavik.Cms.Organization.TaxonomyItemProperty, string>()
            {
                {Jallavik.Cms.Organization.TaxonomyItemProperty.AddedByUserId, "taxonomy_item_added_user"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.DateCreated, "taxonomy_item_date_created"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.DateModified, "taxonomy_item_date_modified"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.ItemId, "taxonomy_item_id"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.ItemType, "taxonomy_item_type"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.ContentLanguage, "taxonomy_item_language"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.ParentId, "taxonomy_id"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.TaxonomyTitle, "taxonomy_name"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.TaxonomyPath, "taxonomy_path"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.TaxonomyType, "taxonomy_type"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.TaxonomyContentLanguage, "taxonomy_language_id"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.Title, "title"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.ReferenceOrder, "taxonomy_item_display_order"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.ContentType, "contenttype"},
                {Jallavik.Cms.Organization.TaxonomyItemProperty.ContentSubtype, "contentsubtype"}
            };
        }
    }
}
