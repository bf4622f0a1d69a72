/*
 * Presents community URL aliases, for community groups and member profiles, in the
 * UrlAliasCommunityData shape while storing them as alias rules. Add, Update, GetItem and GetList
 * go through a rule manager, and each record and criteria object is converted field by field on
 * the way in and on the way out. Delete and the two alias lookups use an alias manager instead.
 * Both managers are created lazily from the request information on first use and then reused for
 * the life of the instance.
 */
using System;
using System.Collections.Generic;
using System.Web.Services;
using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.Framework.Settings.UrlAliasing
{
    public class CommunityAliasManager : CmsApi<CommunityAliasManager>
    {
        /// <summary>
        /// Cached alias manager. It stays null until UrlAliasCommunityInstance is first read.
        /// </summary>
        private IAliasManager _UrlAliasCommunityBL = null;
        /// <summary>
        /// Cached rule manager. It stays null until UrlAliasRuleInstance is first read.
        /// </summary>
        private IAliasRuleManager _ruleInstance = null;
        
        /// <summary>
        /// Creates the alias manager on first access, bound to this instance's RequestInformation,
        /// and returns the same object on every later call.
        /// </summary>
        private IAliasManager UrlAliasCommunityInstance
        {
            get
            {
                if (_UrlAliasCommunityBL == null)
                {
                    _UrlAliasCommunityBL = ObjectFactory.GetAliasManager(this.RequestInformation);
                }
                return _UrlAliasCommunityBL;
            }
        } 

        /// <summary>
        /// Creates the rule manager on first access in the same lazy way, so methods that never
        /// touch rules never create one.
        /// </summary>
        private IAliasRuleManager UrlAliasRuleInstance
        {
            get
            {
                if (_ruleInstance == null)
                {
                    _ruleInstance = ObjectFactory.GetAliasRuleManager(this.RequestInformation);
                }
                return _ruleInstance;
            }
        } 

        #region Public Methods

        #region Constructors

        public CommunityAliasManager() : base() { }
        public CommunityAliasManager(ApiAccessMode mode) : base(mode) { }
        #endregion

        #region Add
        /// <summary>
        /// Stores the community alias as an alias rule and returns the caller's own object. The
        /// rule passed down is a new object, so nothing the rule manager assigns, such as a new Id,
        /// is copied back into the returned data.
        /// </summary>
        public Common.UrlAliasCommunityData Add(Common.UrlAliasCommunityData data)
        {
            this.UrlAliasRuleInstance.Add(this.convertToNewConfig(data));
            return data;
        }
        #endregion

        #region Update
        /// <summary>
        /// Converts the data to a rule with the same Id and hands it to the rule manager. Like Add,
        /// it returns the argument as it was received.
        /// </summary>
        public Common.UrlAliasCommunityData Update(Common.UrlAliasCommunityData data)
        {
            UrlAliasRuleInstance.Update(this.convertToNewConfig(data));
            return data;
        }
        #endregion

        #region Delete
        /// <summary>
        /// Deletes through the alias manager, not the rule manager that Add, Update and GetItem
        /// use.
        /// </summary>
        public void Delete(long id)
        {
            this.UrlAliasCommunityInstance.Delete(id);
        }
        #endregion

        #region GetItem
        /// <summary>
        /// Loads the rule by id and maps it back to community data. Only the fields that
        /// convertOldToNewAliasData copies are filled.
        /// </summary>
        public Common.UrlAliasCommunityData GetItem(long id)
        {
            AliasRuleData aliasRule = this.UrlAliasRuleInstance.GetItem(id);
            return convertOldToNewAliasData(aliasRule);
        }
        #endregion GetItem

        #region GetList

        /// <summary>
        /// Rebuilds the community criteria as rule criteria, runs the query on the rule manager and
        /// converts each returned rule. The results keep the order the rule manager returns them
        /// in.
        /// </summary>
        public List<Common.UrlAliasCommunityData> GetList(CommunityAliasCriteria criteria)
        {
            List<Common.UrlAliasCommunityData> ret = new List<Common.UrlAliasCommunityData>();

            // Every property-typed field, including the aggregate, group-by and order-by fields
            // and each filter's field, goes through convertProperty. Condition, paging, the
            // required SQL and the aggregation flag are copied as they are.
            AliasRuleCriteria ruleCriteria = new AliasRuleCriteria();
            ruleCriteria.AggregateField = convertProperty(criteria.AggregateField);
            ruleCriteria.Condition = criteria.Condition;

            // Each filter group is converted with its own condition, so the structure of grouped
            // filters is kept.
            foreach (Common.CriteriaFilterGroup<Jallavik.Cms.UrlAliasing.CommunityAliasProperty> filterGroup in criteria.FilterGroups)
            {
                ruleCriteria.FilterGroups.Add(this.convertFilterGroup(filterGroup));
            }

            // The required filters go into the existing RequiredFilterGroup of the new criteria,
            // one converted filter at a time.
            foreach (Common.CriteriaFilter<Jallavik.Cms.UrlAliasing.CommunityAliasProperty> filter in criteria.RequiredFilterGroup.Filters)
            {
                ruleCriteria.RequiredFilterGroup.Filters.Add(this.convertFilter(filter));
            }

            foreach (Common.CriteriaFilter<Jallavik.Cms.UrlAliasing.CommunityAliasProperty> filter in criteria.Filters)
            {
                ruleCriteria.Filters.Add(this.convertFilter(filter));
            }

            ruleCriteria.GroupByField = convertProperty(criteria.GroupByField);
            ruleCriteria.GroupByOperation = criteria.GroupByOperation;
            ruleCriteria.OrderByDirection = criteria.OrderByDirection;
            ruleCriteria.OrderByField = convertProperty(criteria.OrderByField);

            // The same PagingInfo object is assigned, not copied, so any changes the rule manager
            // makes to it can be seen by the caller.
            ruleCriteria.PagingInfo = criteria.PagingInfo;
            ruleCriteria.RequiredFilterSql = criteria.RequiredFilterSql;
            ruleCriteria.UseAggregation = criteria.UseAggregation;

            List<AliasRuleData> aliasData = this.UrlAliasRuleInstance.GetList(ruleCriteria);

            foreach (AliasRuleData data in aliasData)
            {
                ret.Add(convertOldToNewAliasData(data));
            }

            return ret;
        }
        #endregion GetList

        #region Custom

        /// <summary>
        /// Returns the alias text of the first alias that targets the given group id with the
        /// community group alias type.
        /// </summary>
        public string GetCommunityGroupAlias(long groupId)
        {
            AliasCriteria criteria = new AliasCriteria();
            // A new PagingInfo with default settings limits the query to whatever page that
            // default describes.
            criteria.PagingInfo = new PagingInfo();

            criteria.AddFilter(AliasProperty.TargetID, Common.CriteriaFilterOperator.EqualTo, groupId);
            criteria.AddFilter(AliasProperty.AliasType, Common.CriteriaFilterOperator.EqualTo, Cms.Common.EkEnumeration.AliasRuleType.DisplayCommunityGroup);
            List<AliasData> data = UrlAliasCommunityInstance.GetList(criteria);
            List<Common.UrlAliasCommunityData> ret = new List<Common.UrlAliasCommunityData>();
            // At least one match is expected. If the list is empty, reading index 0 throws
            // ArgumentOutOfRangeException.
            return data[0].Alias;

        }

        /// <summary>
        /// Works the same way as GetCommunityGroupAlias, but filters on the community member alias
        /// type and the user id. It also needs at least one match.
        /// </summary>
        public string GetUserAlias(long userId)
        {
            AliasCriteria criteria = new AliasCriteria();
            criteria.PagingInfo = new PagingInfo();

            criteria.AddFilter(AliasProperty.TargetID, Common.CriteriaFilterOperator.EqualTo, userId);
            criteria.AddFilter(AliasProperty.AliasType, Common.CriteriaFilterOperator.EqualTo, Jallavik.Cms.Common.EkEnumeration.AliasRuleType.DisplayCommunityMember);
            List<AliasData> data = UrlAliasCommunityInstance.GetList(criteria);
            List<Common.UrlAliasCommunityData> ret = new List<Common.UrlAliasCommunityData>();
            return data[0].Alias;

        }

        #endregion

        #endregion

        #region Private Methods

        private Common.UrlAliasCommunityData convertAliasData(AliasData aliasData)
        {
            Common.UrlAliasCommunityData oldAlias = new Common.UrlAliasCommunityData();

            
            string isDir = aliasData.Alias.EndsWith("/") ? "/" : "";
            if (isDir.Length > 0)
            {
                oldAlias.FileExtension = isDir;
                string dirAlias = aliasData.Alias.Substring(0, aliasData.Alias.LastIndexOf("/"));
                oldAlias.AliasName = dirAlias.Substring(0, aliasData.Alias.LastIndexOf("/"));


            }
            else
            {
                // An alias with neither a trailing slash nor a dot gives "" and the whole alias.
                int dotIndex = aliasData.Alias.LastIndexOf(".");
                oldAlias.FileExtension = dotIndex >= 0 ? aliasData.Alias.Substring(dotIndex) : "";

                oldAlias.AliasName = dotIndex >= 0 ? aliasData.Alias.Substring(0, dotIndex) : aliasData.Alias;
          
            }
            oldAlias.AliasPath = aliasData.Alias;


            
            if ((aliasData.Type == Cms.Common.EkEnumeration.AliasRuleType.DisplayCommunityMember))
                oldAlias.CommunityAliasType = Cms.Common.EkEnumeration.CommunityAliasType.UserProfile;
            else
                oldAlias.CommunityAliasType = Cms.Common.EkEnumeration.CommunityAliasType.CommunityGroup;
            oldAlias.Id = aliasData.Id;
            oldAlias.IsDefault = aliasData.IsDefault;
            oldAlias.IsEnabled = aliasData.IsEnabled;
            oldAlias.LanguageId = aliasData.LanguageId;
            oldAlias.ObjectId = aliasData.TargetId;
            oldAlias.SiteId = aliasData.SiteId;
            oldAlias.Target = aliasData.TargetURL;
            return oldAlias;
        }

        /// <summary>
        /// Maps a rule to community data. The rule's Prefix becomes AliasPath and its Name becomes
        /// AliasName. Target, ObjectId and FileExtension are left at their defaults.
        /// </summary>
        private Common.UrlAliasCommunityData convertOldToNewAliasData(AliasRuleData data)
        {
            Common.UrlAliasCommunityData oldAlias = new Common.UrlAliasCommunityData();
            
            oldAlias.Id = data.Id;
            oldAlias.SourceParmName = data.SourceParamName;
            oldAlias.SiteId = data.SiteId;
            oldAlias.AliasPath = data.Prefix;
            oldAlias.AliasName = data.Name;
            oldAlias.LanguageId = data.LanguageId;
            oldAlias.IsEnabled = data.IsEnabled;
            // A community member rule becomes UserProfile. Every other rule type falls through to
            // CommunityGroup.
            if ((data.Type == Cms.Common.EkEnumeration.AliasRuleType.DisplayCommunityMember))
                oldAlias.CommunityAliasType = Cms.Common.EkEnumeration.CommunityAliasType.UserProfile;
            else
                oldAlias.CommunityAliasType = Cms.Common.EkEnumeration.CommunityAliasType.CommunityGroup;
            return oldAlias;
        }

        /// <summary>
        /// Builds a new rule from community data. CommunityGroup becomes a community group rule,
        /// and every other community alias type becomes a community member rule.
        /// </summary>
        private AliasRuleData convertToNewConfig(Common.UrlAliasCommunityData data)
        {
            AliasRuleData aliasRule = new AliasRuleData();
            aliasRule.Id = data.Id;
            aliasRule.IsEnabled = data.IsEnabled;
            if (data.CommunityAliasType == Cms.Common.EkEnumeration.CommunityAliasType.CommunityGroup)
                aliasRule.Type = Cms.Common.EkEnumeration.AliasRuleType.DisplayCommunityGroup;
            else
                aliasRule.Type = Cms.Common.EkEnumeration.AliasRuleType.DisplayCommunityMember;

            // Every rule created here targets a CMS page template source, whatever the input.
            aliasRule.TargetTemplateSource = Cms.Common.EkEnumeration.TargetTemplateSource.CMSPage;
            aliasRule.SourceParamName = data.SourceParmName;
            aliasRule.SiteId = data.SiteId;
            // AliasPath and AliasName go to Prefix and Name, which is the reverse of the mapping
            // in convertOldToNewAliasData, so a record keeps these values through a save and a
            // reload.
            aliasRule.Prefix = data.AliasPath;
            aliasRule.Name = data.AliasName;
            aliasRule.LanguageId = data.LanguageId;
            aliasRule.IsEnabled = data.IsEnabled;
            return aliasRule;
        }

        /// <summary>
        /// Translates a community alias property to a rule property for sorting, grouping,
        /// aggregation and filters. Any value not listed in the switch keeps the starting value,
        /// Id.
        /// </summary>
        private AliasRuleProperty convertProperty(Jallavik.Cms.UrlAliasing.CommunityAliasProperty oldProperty)
        {
            AliasRuleProperty ret = AliasRuleProperty.Id;

            switch (oldProperty)
            {
                case Jallavik.Cms.UrlAliasing.CommunityAliasProperty.LastModified:
                    {
                        ret = AliasRuleProperty.DateModified;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.CommunityAliasProperty.AliasType:
                    {
                        ret = AliasRuleProperty.Type;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.CommunityAliasProperty.AliasName:
                    {
                        ret = AliasRuleProperty.Id;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.CommunityAliasProperty.SourceParmName:
                    {
                        ret = AliasRuleProperty.SourceParamName;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.CommunityAliasProperty.SiteId:
                    {
                        ret = AliasRuleProperty.SiteId;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.CommunityAliasProperty.AliasPath:
                    {
                        ret = AliasRuleProperty.Name;
                        break;
                    }
                case Jallavik.Cms.UrlAliasing.CommunityAliasProperty.LanguageId:
                    {
                        ret = AliasRuleProperty.LanguageId;
                        break;
                    }
            }

            return ret;
        }

        /// <summary>
        /// Copies a single filter, changing only its field through convertProperty. The operator
        /// and value are kept as they are.
        /// </summary>
        private Common.CriteriaFilter<AliasRuleProperty> convertFilter(Common.CriteriaFilter<Jallavik.Cms.UrlAliasing.CommunityAliasProperty> oldFilter)
        {
            return new Common.CriteriaFilter<AliasRuleProperty>()
            {
                Field = convertProperty(oldFilter.Field),
                Operator = oldFilter.Operator,
                Value = oldFilter.Value
            };
        }

        /// <summary>
        /// Creates a new group with the old group's condition and adds the converted form of each
        /// filter, in the original order.
        /// </summary>
        private Common.CriteriaFilterGroup<AliasRuleProperty> convertFilterGroup(Common.CriteriaFilterGroup<Jallavik.Cms.UrlAliasing.CommunityAliasProperty> oldGroup)
        {
            Common.CriteriaFilterGroup<AliasRuleProperty> newGroup = new Common.CriteriaFilterGroup<AliasRuleProperty>();
            newGroup.Condition = oldGroup.Condition;
            foreach (Common.CriteriaFilter<Jallavik.Cms.UrlAliasing.CommunityAliasProperty> filter in oldGroup.Filters)
            {
                newGroup.Filters.Add(this.convertFilter(filter));
            }

            return newGroup;
        }
        #endregion Private Methods

    }
}
