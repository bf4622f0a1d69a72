/*
 * Adapts the rule and alias managers from ObjectFactory to the UrlAliasCommunityData shape used by
 * community alias callers. Single-rule reads, site listings, adds and updates go through the rule
 * manager as AliasRuleData. Per-user and per-group lookups and deletes go through the alias
 * manager as AliasData. Each manager is created on first use from the current request information
 * and then kept for the life of the instance, so an instance stays tied to the request it first
 * saw. The private converters map between the two shapes in each direction.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.UrlAliasing;
using Criteria = Jallavik.Cms.Common.Criteria<Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty>;

namespace Jallavik.Cms.UrlAliasing
{
    /// <summary>
    /// Summary description for UrlAliasCommunityBI
    /// </summary>
    public class UrlAliasCommunityBI
    {
         #region Members
         /// <summary>
         /// Cached alias manager; read it only through UrlAliasCommunityInstance, which fills it on
         /// first access.
         /// </summary>
         private IAliasManager _UrlAliasCommunityBL;
		 /// <summary>
		 /// Cached rule manager; read it only through UrlAliasRuleInstance, which fills it on first
		 /// access.
		 /// </summary>
		 private IAliasRuleManager _ruleInstance;

        private IAliasManager UrlAliasCommunityInstance
        {
            get
            {
                if (_UrlAliasCommunityBL == null)
                {
                    // The request information is fetched here once, at first use, not on every
                    // call.
                    _UrlAliasCommunityBL = ObjectFactory.GetAliasManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                }
                return _UrlAliasCommunityBL;
            }
        }
		private IAliasRuleManager UrlAliasRuleInstance
        {
            get
            {
                if (_ruleInstance == null)
                {
                    _ruleInstance = ObjectFactory.GetAliasRuleManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                }
                return _ruleInstance;
            }
        }
		#endregion

		#region "Public Methods"
        public UrlAliasCommunityData GetItem(long communityAliasId)
        {
            // The id is used as a rule id, so the result carries rule fields such as Prefix and
            // Name but no target, extension or default flag.
            AliasRuleData rule = UrlAliasRuleInstance.GetItem(communityAliasId);
            return convertOldToNewAliasData(rule);
        }

        public List<Jallavik.Cms.Common.UrlAliasCommunityData> GetList(PagingInfo paging, long siteId, Jallavik.Cms.Common.EkEnumeration.CommunityAliasOrderBy orderBy)
        {
            var criteria = new AliasRuleCriteria();
            criteria.PagingInfo = paging;
            // Rules are filtered to the given site, plus an Or group below that matches either the
            // Group or the User rule type.
            criteria.AddFilter(AliasRuleProperty.SiteId, CriteriaFilterOperator.EqualTo, siteId);
            var group = new CriteriaFilterGroup<AliasRuleProperty>();
            group.Condition = LogicalOperation.Or;
            group.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Group);
            group.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.User);
            criteria.FilterGroups.Add(group);
            List<AliasRuleData> rules = UrlAliasRuleInstance.GetList(criteria);

            List<UrlAliasCommunityData> list = new List<UrlAliasCommunityData>();
            foreach (AliasRuleData rule in rules)
            {
                list.Add(convertOldToNewAliasData(rule));
            }
            return list;
        }

        public List<UrlAliasCommunityData> GetListUser(long userId)
        {
            var criteria = new AliasCriteria();
            // A fresh PagingInfo with its default settings is passed, so how many aliases come
            // back depends on those defaults.
            criteria.PagingInfo = new PagingInfo();
            // ContentId carries the user id here; with the User type filter this selects that
            // user's concrete aliases rather than rules.
            criteria.AddFilter(AliasProperty.ContentId, CriteriaFilterOperator.EqualTo, userId);
            criteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.User);

            List<AliasData> aliases = UrlAliasCommunityInstance.GetList(criteria);

            List<UrlAliasCommunityData> list = new List<UrlAliasCommunityData>();
            foreach (AliasData alias in aliases) {
                list.Add(convertAliasData(alias));
            }
            return list;

        }

        public List<UrlAliasCommunityData> GetListGroup(long groupId)
        {
            var criteria = new AliasCriteria();
            criteria.PagingInfo = new PagingInfo();
            // Same lookup as GetListUser but with the Group type, so ContentId is matched against
            // a group id.
            criteria.AddFilter(AliasProperty.ContentId, CriteriaFilterOperator.EqualTo, groupId);
            criteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Group);

            List<AliasData> aliases = UrlAliasCommunityInstance.GetList(criteria);

            List<UrlAliasCommunityData> list = new List<UrlAliasCommunityData>();
            foreach (AliasData alias in aliases)
            {
                list.Add(convertAliasData(alias));
            }
            return list;
        }

        public string GetUrlAliasForUser(long userId)
        {
            var criteria = new AliasCriteria();
            criteria.PagingInfo = new PagingInfo();
            criteria.AddFilter(AliasProperty.ContentId, CriteriaFilterOperator.EqualTo, userId);
            criteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.User);

            List<AliasData> aliases = UrlAliasCommunityInstance.GetList(criteria);

            // A null or empty result yields an empty string; otherwise the first alias in the
            // manager's order wins, e.g. aliases "members/jo" then "jo" give "members/jo".
            if (aliases == null || aliases.Count == 0)
            {
                return string.Empty;
            }
            return aliases[0].Alias;
        }

        public string GetUrlAliasForGroup(long groupId)
        {
            var criteria = new AliasCriteria();
            criteria.PagingInfo = new PagingInfo();
            criteria.AddFilter(AliasProperty.ContentId, CriteriaFilterOperator.EqualTo, groupId);
            criteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Group);

            List<AliasData> aliases = UrlAliasCommunityInstance.GetList(criteria);

            if (aliases == null || aliases.Count == 0)
            {
                return string.Empty;
            }
            return aliases[0].Alias;
        }

        public UrlAliasCommunityData Add(UrlAliasCommunityData data)
		{
            // The input is converted to a new rule object and saved; nothing the rule manager sets
            // on that rule is copied back, so the caller gets its own object as passed in.
            UrlAliasRuleInstance.Add(convertToNewConfig(data));
            return data;
		}

        public UrlAliasCommunityData Update(UrlAliasCommunityData data)
        {
            UrlAliasRuleInstance.Update(convertToNewConfig(data));
            return data;
		}

        public void Delete(long id)
        {
            // Deletes through the alias manager rather than the rule manager used by Add and
            // Update, so the id given here goes to the alias manager.
            UrlAliasCommunityInstance.Delete(id);
        }
        public void ClearCache()
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            // Clears the named cache segment through a settings manager built from the current
            // request; the managers held by this instance are not reset.
            aliasSettingsManager.ClearCache("Segment:Jallavik:UrlAliasing");
        }
        public List<EkEnumeration.CommunityAliasType> GetCommunityAliasTypes()
        {
            // A fixed list, Group then User, built anew on each call.
            return new List<EkEnumeration.CommunityAliasType>
            {
                EkEnumeration.CommunityAliasType.Group, EkEnumeration.CommunityAliasType.User
            };
        }
		#endregion

		#region "Private Methods"
        /// <summary>
        /// Splits a stored alias into name and extension. A trailing slash makes "/" the extension;
        /// otherwise the text from the last dot on is the extension, e.g. "members/jo.aspx" gives
        /// name "members/jo" and extension ".aspx". An alias with neither a trailing slash nor a
        /// dot gets an empty extension and keeps the whole alias as its name.
        /// </summary>
        private UrlAliasCommunityData convertAliasData(AliasData aliasData)
        {
            UrlAliasCommunityData data = new UrlAliasCommunityData();
            // filename holds "/" only when the alias ends in a slash, and its length picks the
            // branch below.
            string filename = aliasData.Alias.EndsWith("/") ? "/" : "";

            if (filename.Length > 0)
            {
                data.FileExtension = filename;
                string aliasPath = aliasData.Alias.Substring(0, aliasData.Alias.LastIndexOf("/"));
                // Both cuts use the same index, so the name is the alias minus its final slash:
                // "groups/chess/" gives "groups/chess".
                data.AliasName = aliasPath.Substring(0, aliasData.Alias.LastIndexOf("/"));                   
            }
            else
            {
                int dotIndex = aliasData.Alias.LastIndexOf(".");
                // The last dot anywhere in the alias is used, so "a.b/c" gives name "a" and
                // extension ".b/c".
                data.FileExtension = dotIndex >= 0 ? aliasData.Alias.Substring(dotIndex) : "";
                data.AliasName = dotIndex >= 0 ? aliasData.Alias.Substring(0, dotIndex) : aliasData.Alias;
            }
            // AliasPath keeps the full stored alias, so it repeats the name plus extension rather
            // than holding only a folder prefix.
            data.AliasPath = aliasData.Alias;

            // Every alias type other than User is reported as Group.
            if (aliasData.Type == EkEnumeration.AliasRuleType.User)
            {
                data.CommunityAliasType = EkEnumeration.CommunityAliasType.User;
            }
            else
            {
                data.CommunityAliasType = EkEnumeration.CommunityAliasType.Group;
            }

            data.Id = aliasData.Id;
            data.IsDefault = aliasData.IsDefault;
            data.IsEnabled = aliasData.IsEnabled;
            data.LanguageId = aliasData.LanguageId;
            data.ObjectId = aliasData.TargetId;
            data.SiteId = aliasData.SiteId;
            data.Target = aliasData.TargetURL;

            return data;
        }

        /// <summary>
        /// Maps a rule back to the community shape. Prefix becomes AliasPath and Name becomes
        /// AliasName, the reverse of convertToNewConfig. Target, extension, object id and default
        /// flag are left at their defaults.
        /// </summary>
        private UrlAliasCommunityData convertOldToNewAliasData(AliasRuleData data)
        {
            UrlAliasCommunityData result = new UrlAliasCommunityData();
            result.Id = data.Id;
            result.SourceParmName = data.SourceParamName;
            result.SiteId = data.SiteId;
            result.AliasPath = data.Prefix;
            result.AliasName = data.Name;
            result.LanguageId = data.LanguageId;
            result.IsEnabled = data.IsEnabled;
            if (data.Type == EkEnumeration.AliasRuleType.User)
            {
                result.CommunityAliasType = EkEnumeration.CommunityAliasType.User;
            }
            else
            {
                result.CommunityAliasType = EkEnumeration.CommunityAliasType.Group;
            }
            return result;
        }

        /// <summary>
        /// Builds the rule saved by Add and Update. The type test mirrors the readers' test: here
        /// any community type other than Group becomes a User rule.
        /// </summary>
        private AliasRuleData convertToNewConfig(UrlAliasCommunityData data)
        {
            AliasRuleData result = new AliasRuleData();
            result.Id = data.Id;
            result.IsEnabled = data.IsEnabled;

            if (data.CommunityAliasType == EkEnumeration.CommunityAliasType.Group)
            {
                result.Type = EkEnumeration.AliasRuleType.Group;
            }
            else
            {
                result.Type = EkEnumeration.AliasRuleType.User;
            }
            // Every rule built here gets no target template source; IsDefault, FileExtension,
            // Target and ObjectId of the input are not carried into the rule.
            result.TargetTemplateSource = EkEnumeration.TargetTemplateSource.None;
            result.SourceParamName = data.SourceParmName;
            result.SiteId = data.SiteId;
            result.Prefix = data.AliasPath;
            result.Name = data.AliasName;
            result.LanguageId = data.LanguageId;
            result.IsEnabled = data.IsEnabled;
            return result;
        }
		#endregion
	}
	
}
