/*
 * Presents manual URL aliases, which point at content items, in the UrlAliasManualData shape while
 * storing them through the alias manager as alias records. Each CRUD call converts the record one
 * way, calls the alias manager and converts the result back. Criteria are rebuilt field by field
 * through the property mapping. Converting back to the manual shape splits the alias into a name
 * and an extension and loads the target content item to fill in its title. The managers are
 * created lazily from the request information and reused.
 */
using System.Collections.Generic;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Content;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.Framework.Settings.UrlAliasing
{
    public class ManualAliasManager : CmsApi<ManualAliasManager>
    {
        /// <summary>
        /// Cached alias manager. It is filled on the first read of GetAliasManager.
        /// </summary>
        private IAliasManager m_EkUrlAliasManualBL = null;
        private IAliasRuleManager _aliasRuleManager = null;
        private IUrlRequestManager _requestManager = null;

        #region Constructors

        public ManualAliasManager() : base() { }
        public ManualAliasManager(ApiAccessMode mode) : base(mode) { }
        #endregion
        
        /// <summary>
        /// Creates the alias manager on first access, using this instance's RequestInformation, and
        /// returns the cached one after that.
        /// </summary>
        private IAliasManager GetAliasManager
        {
            get
            {
                if (m_EkUrlAliasManualBL == null)
                {
                    m_EkUrlAliasManualBL = ObjectFactory.GetAliasManager(this.RequestInformation);
                }
                return m_EkUrlAliasManualBL;
            }
        }

        /// <summary>
        /// Creates and caches the alias rule manager in the same lazy way.
        /// </summary>
        private IAliasRuleManager GetRuleManager
        {
            get
            {
                if (_aliasRuleManager == null)
                {
                    _aliasRuleManager = ObjectFactory.GetAliasRuleManager(this.RequestInformation);
                }
                return _aliasRuleManager;
            }
        }

        /// <summary>
        /// Creates and caches the URL request manager in the same lazy way.
        /// </summary>
        private IUrlRequestManager GetRequestManager
        {
            get
            {
                if (_requestManager == null)
                {
                    _requestManager = ObjectFactory.GetURLRequestManager(this.RequestInformation);
                }
                return _requestManager;
            }
        }

        #region CRUD
        /// <summary>
        /// Unlike the community manager, this returns the record the alias manager hands back,
        /// converted again. Values set during the store, such as a new Id, therefore reach the
        /// caller.
        /// </summary>
        public Common.UrlAliasManualData Add(Common.UrlAliasManualData data)
        {
            return(this.ConvertNewAliasToOld(GetAliasManager.Add(this.ConvertOldAliasToNew(data))));
        }

        /// <summary>
        /// Converts the data, updates it and returns the stored result in the manual shape.
        /// </summary>
        public Common.UrlAliasManualData Update(Common.UrlAliasManualData data)
        {
            return(this.ConvertNewAliasToOld(GetAliasManager.Update(this.ConvertOldAliasToNew(data))));
        }

        public void Delete(long id)
        {
            GetAliasManager.Delete(id);
        }

        public Common.UrlAliasManualData GetItem(long id)
        {
            // The conversion also loads the content item named by TargetId to read its title.
            return ConvertNewAliasToOld(GetAliasManager.GetItem(id));
        }

        /// <summary>
        /// Rebuilds the manual criteria as alias criteria, queries the alias manager and converts
        /// each result. Property fields are mapped through convertProperty. Everything else,
        /// including the PagingInfo object, is passed on unchanged.
        /// </summary>
        public List<Common.UrlAliasManualData> GetList(ManualAliasCriteria criteria)
        {
            List<Common.UrlAliasManualData> ret = new List<Common.UrlAliasManualData>();

            AliasCriteria aliasCriteria = new AliasCriteria();
            aliasCriteria.AggregateField = convertProperty(criteria.AggregateField);
            aliasCriteria.Condition = criteria.Condition;

            // Each filter group is converted with its condition kept, and its filters are mapped
            // one by one.
            foreach (Common.CriteriaFilterGroup<Jallavik.Cms.UrlAliasing.ManualAliasProperty> filterGroup in criteria.FilterGroups)
            {
                aliasCriteria.FilterGroups.Add(this.convertFilterGroup(filterGroup));
            }

            foreach (Common.CriteriaFilter<Jallavik.Cms.UrlAliasing.ManualAliasProperty> filter in criteria.RequiredFilterGroup.Filters)
            {
                aliasCriteria.RequiredFilterGroup.Filters.Add(this.convertFilter(filter));
            }

            foreach (Common.CriteriaFilter<Jallavik.Cms.UrlAliasing.ManualAliasProperty> filter in criteria.Filters)
            {
                aliasCriteria.Filters.Add(this.convertFilter(filter));
            }

            aliasCriteria.GroupByField = convertProperty(criteria.GroupByField);
            aliasCriteria.GroupByOperation = criteria.GroupByOperation;
            aliasCriteria.OrderByDirection = criteria.OrderByDirection;
            aliasCriteria.OrderByField = convertProperty(criteria.OrderByField);

            aliasCriteria.PagingInfo = criteria.PagingInfo;
            aliasCriteria.RequiredFilterSql = criteria.RequiredFilterSql;
            aliasCriteria.UseAggregation = criteria.UseAggregation;

            // Each returned alias costs one content lookup during conversion, so a page of N
            // aliases makes N content reads.
            List<AliasData> aliasData = GetAliasManager.GetList(aliasCriteria);

            foreach (AliasData data in aliasData)
            {
                ret.Add(ConvertNewAliasToOld(data));
            }

            return ret;
        }

        /// <summary>
        /// Looks up the alias of content item id in the request's current content language, with
        /// the target type fixed to content.
        /// </summary>
        public Common.UrlAliasManualData GetDefaultAlias(long id)
        {
            return ConvertNewAliasToOld(GetAliasManager.GetAlias(id, RequestInformation.ContentLanguage, Cms.Common.EkEnumeration.TargetType.Content));
        }

        /// <summary>
        /// Clears the alias settings cache segment named by this fixed key.
        /// </summary>
        public void ClearCache()
        {
            ObjectFactory.GetAliasSettingsManager(this.RequestInformation).ClearCache("Segment:Jallavik:UrlAliasing");
        }

        #endregion CRUD

        #region Private

        /// <summary>
        /// Maps an alias record to the manual shape. AliasName, AliasPageName and DisplayAlias all
        /// start as the full alias text, and AliasName is then replaced by the split below.
        /// </summary>
        private Common.UrlAliasManualData ConvertNewAliasToOld(AliasData aliasData)
        {
            // A content manager is created on every call and is not cached in a field.
            IContentManager cManager = ObjectFactory.GetContent(this.RequestInformation);

            
            Common.UrlAliasManualData oldAlias = new Common.UrlAliasManualData();
            oldAlias.Id = aliasData.Id;
            oldAlias.AliasName = aliasData.Alias;
            oldAlias.AliasPageName = aliasData.Alias;
            oldAlias.ContentId = aliasData.TargetId;
            oldAlias.ContentLanguage = aliasData.LanguageId;
            // Reads the target content item to get its title. The second argument is passed as
            // false.
            oldAlias.ContentTitle = cManager.GetItem(aliasData.TargetId, false).Title;
            oldAlias.DisplayAlias = aliasData.Alias;


            // "a/b/" gives extension "/" and name "a/b". "page.aspx" gives ".aspx" and "page". An
            // alias with no slash at the end and no dot gives "" and the whole alias.
            string isDir = aliasData.Alias.EndsWith("/") ? "/" : "";
            if (isDir.Length > 0)
            {
                oldAlias.FileExtension = isDir;
                string dirAlias = aliasData.Alias.Substring(0, aliasData.Alias.LastIndexOf("/"));
                oldAlias.AliasName = dirAlias.Substring(0, aliasData.Alias.LastIndexOf("/"));
            }
            else
            {
                int dotIndex = aliasData.Alias.LastIndexOf(".");
                oldAlias.FileExtension = dotIndex >= 0 ? aliasData.Alias.Substring(dotIndex) : "";
                oldAlias.AliasName = dotIndex >= 0 ? aliasData.Alias.Substring(0, dotIndex) : aliasData.Alias;
            }


            // NodeId maps to LibraryId, and TargetURL maps to Target, which matches what
            // ConvertOldAliasToNew writes.
            oldAlias.IsDefault = aliasData.IsDefault;
            oldAlias.IsEnabled = aliasData.IsEnabled;
            oldAlias.LibraryId = aliasData.NodeId;
            oldAlias.QueryString = aliasData.QueryString;
            oldAlias.QueryStringAction = aliasData.QueryStringAction;
            oldAlias.SiteId = aliasData.SiteId;
            oldAlias.Target = aliasData.TargetURL;

            return oldAlias;
        }

        /// <summary>
        /// Builds an alias record from the manual shape. The type is fixed to a manual CMS page
        /// alias and the target type to content, whatever the input.
        /// </summary>
        private AliasData ConvertOldAliasToNew(Common.UrlAliasManualData aliasData)
        {
            AliasData newAlias = new AliasData();
            // Puts the alias back together from the split parts: "page" and ".aspx" give
            // "page.aspx", and "a/b" and "/" give "a/b/". This reverses the split in
            // ConvertNewAliasToOld.
            newAlias.Alias = aliasData.AliasName + aliasData.FileExtension;
            newAlias.Id = aliasData.Id;
            newAlias.IsDefault = aliasData.IsDefault;
            newAlias.IsEnabled = aliasData.IsEnabled;
            newAlias.LanguageId = aliasData.ContentLanguage;
            newAlias.NodeId = aliasData.LibraryId;
            newAlias.QueryString = aliasData.QueryString;
            newAlias.QueryStringAction = aliasData.QueryStringAction;
            newAlias.SiteId = aliasData.SiteId;
            // ContentId becomes TargetId and ContentLanguage becomes LanguageId. ContentTitle is
            // not carried across because it is read from the content item.
            newAlias.TargetId = aliasData.ContentId;
            newAlias.TargetType = Cms.Common.EkEnumeration.TargetType.Content;
            newAlias.TargetURL = aliasData.Target;
            newAlias.Type = Cms.Common.EkEnumeration.AliasRuleType.CmsPageManual;
            return newAlias;
        }

        /// <summary>
        /// Maps an old property to an alias property. AliasName, ContentTitle,
        /// DisplayAlias and AliasPageName all map to Alias. Unlisted values default to Id.
        /// </summary>
        private AliasProperty convertProperty(Jallavik.Cms.UrlAliasing.ManualAliasProperty oldProperty)
        {
            AliasProperty ret = AliasProperty.Id;

            switch (oldProperty)
            {
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.AliasName:
                    {
                        ret = AliasProperty.Alias;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.AliasPageName:
                    {
                        ret = AliasProperty.Alias;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.ContentId:
                    {
                        ret = AliasProperty.TargetID;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.ContentLanguage:
                    {
                        ret = AliasProperty.LanguageId;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.ContentTitle:
                    {
                        ret = AliasProperty.Alias;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.DisplayAlias:
                    {
                        ret = AliasProperty.Alias;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.IsDefault:
                    {
                        ret = AliasProperty.IsDefault;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.LibraryId:
                    {
                        ret = AliasProperty.NodeId;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.QueryString:
                    {
                        ret = AliasProperty.QueryString;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.QueryStringAction:
                    {
                        ret = AliasProperty.QueryStringAction;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.SiteId:
                    {
                        ret = AliasProperty.SiteId;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.ManualAliasProperty.Target:
                    {
                        ret = AliasProperty.TargetURL;
                        break;
                    }
            }

            return ret;
        }

        /// <summary>
        /// Copies one filter and maps only its field. The operator and value pass through
        /// unchanged.
        /// </summary>
        private Common.CriteriaFilter<AliasProperty> convertFilter(Common.CriteriaFilter<Jallavik.Cms.UrlAliasing.ManualAliasProperty> oldFilter)
        {
            return new Common.CriteriaFilter<AliasProperty>()
            {
                Field = convertProperty(oldFilter.Field),
                Operator = oldFilter.Operator,
                Value = oldFilter.Value
            };
        }

        /// <summary>
        /// Builds a new group with the same condition and the converted form of each filter, in the
        /// original order.
        /// </summary>
        private Common.CriteriaFilterGroup<AliasProperty> convertFilterGroup(Common.CriteriaFilterGroup<Jallavik.Cms.UrlAliasing.ManualAliasProperty> oldGroup)
        {
            Common.CriteriaFilterGroup<AliasProperty> newGroup = new Common.CriteriaFilterGroup<AliasProperty>();
            newGroup.Condition = oldGroup.Condition;
            foreach (Common.CriteriaFilter<Jallavik.Cms.UrlAliasing.ManualAliasProperty> filter in oldGroup.Filters)
            {
                newGroup.Filters.Add(this.convertFilter(filter));
            }

            return newGroup;
        }

        #endregion private
    }
}
