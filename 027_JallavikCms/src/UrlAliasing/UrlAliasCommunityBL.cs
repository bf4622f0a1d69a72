/*
 * Manages community aliases through UrlAliasCommunityDal. Instance writes validate the row, run
 * each configured UrlAliasingStrategy's before hook, write, then run the after hooks, so a
 * validation, hook or database error stops the sequence before any after hook runs. Static lookups
 * first honour the community aliasing switch in UrlAliasSettingsBL. When community caching is on,
 * they try UrlAliasCache before the database and cache only non-empty results. The strategy list
 * is loaded once and shared by all instances, while each instance creates its own DAL on first
 * use.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.UrlAliasing
{
/// <summary>
/// Summary description for UrlAliasCommunityBL
/// </summary>
internal class UrlAliasCommunityBL
{
    #region Members
    private UrlAliasCommunityDal _UrlAliasCommunityDal;
    /// <summary>
    /// Static, so the strategies loaded under "UrlAliasing" are shared by every instance and not
    /// reloaded once set.
    /// </summary>
    private static List<UrlAliasingStrategy> _strategies;

    private static List<UrlAliasingStrategy> Strategies
    {
        get
        {
            if (_strategies == null)
            {
                _strategies = ObjectFactory.GetStrategyList<UrlAliasingStrategy>("UrlAliasing");
            }
            return _strategies;
        }
    }
    #endregion

    #region "Public Methods"

    public UrlAliasCommunityData GetItem(long communityAliasId)
    {
        // With community aliasing off, an empty data object is returned without a read; Update and
        // Delete then use that empty object as the existing row.
        if (UrlAliasSettingsBL.IsCommunityAliasingEnabled == false)
        {
            return new UrlAliasCommunityData();
        }
        // The DAL receives a condition string built from a long, e.g. " communityAliasId = 42".
        string criteria = " communityAliasId = " + communityAliasId.ToString();
        return UrlAliasCommunityRW.GetItemData(criteria, string.Empty);
    }

    public List<UrlAliasCommunityData> GetList(PagingInfo paging, long siteId, Jallavik.Cms.Common.EkEnumeration.CommunityAliasOrderBy orderBy)
    {
        if (UrlAliasSettingsBL.IsCommunityAliasingEnabled == false)
        {
            return new List<UrlAliasCommunityData>();
        }
        // The DAL receives the paging and empty strings for its other two arguments.
        return UrlAliasCommunityRW.GetListData(paging, string.Empty, string.Empty);
    }

    public UrlAliasCommunityData Add(UrlAliasCommunityData data)
    {
        try
        {
            // Validation can change the row before it is saved. It trims slashes from AliasPath,
            // fills a default replacement character and may force IsDefault and IsEnabled.
            ValidateRow(EkEnumeration.EditMode.Add, data, null);
            OnBeforeAddAlias(data);
            UrlAliasCommunityRW.AddData(data);
            OnAfterAddAlias(data);
            return data;
        }
        catch (SqlException ex)
        {
            // 2627 is SQL Server's unique-key violation and 50000 the number of a raised error
            // with custom text. Both surface as the duplicate alias message; any other SQL error
            // is rethrown unchanged with its stack.
            if (ex.Number == 2627)
            {
                throw (new Exception(ErrorMessages.DuplicateAutoAlias));
            }
            else if (ex.Number == 50000)
            {
                throw (new Exception(ErrorMessages.DuplicateAutoAlias));
            }
            else
            {
                throw;
            }
        }
    }

    public UrlAliasCommunityData Update(UrlAliasCommunityData data)
    {
        try
        {
            UrlAliasCommunityData existingData = new UrlAliasCommunityData();
            // The literal "[Site Root]" stands for an empty path and is cleared before validation
            // and saving.
            if (data.AliasPath == "[Site Root]")
            {
                data.AliasPath = "";
            }
            // The stored row is read first because the default and enabled rules compare old with
            // new values, and the DAL update receives both.
            existingData = GetItem(data.Id);
            ValidateRow(EkEnumeration.EditMode.Update, data, existingData);
            OnBeforeUpdateAlias(data);
            UrlAliasCommunityRW.UpdateData(data, existingData);
            OnAfterUpdateAlias(data);
            return data;
        }
        catch (SqlException ex)
        {
            if (ex.Number == 2627)
            {
                throw (new Exception(ErrorMessages.DuplicateAutoAlias));
            }
            else if (ex.Number == 50000)
            {
                throw (new Exception(ErrorMessages.DuplicateAutoAlias));
            }
            else
            {
                throw;
            }
        }
    }

    public void Delete(long id)
    {
        UrlAliasCommunityData existingData = new UrlAliasCommunityData();
        existingData = GetItem(id);
        // Only the existing row is checked for a delete; newRow is null, and the Delete branch of
        // ValidateRow never touches it.
        ValidateRow(EkEnumeration.EditMode.Delete, null, existingData);
        OnBeforeDeleteAlias(id);
        UrlAliasCommunityRW.DeleteData(id);
        OnAfterDeleteAlias(id);
    }
    public List<EkEnumeration.CommunityAliasType> GetCommunityAliasTypes()
    {
        return Utilities.EnumToList<EkEnumeration.CommunityAliasType>();
    }

    #endregion
    #region "Private Methods"

    /// <summary>
    /// Created on first access and then reused; every instance read and write goes through it.
    /// </summary>
    private UrlAliasCommunityDal UrlAliasCommunityRW
    {
        get
        {
            if (_UrlAliasCommunityDal == null)
            {
                _UrlAliasCommunityDal = new UrlAliasCommunityDal();
            }
            return _UrlAliasCommunityDal;
        }
    }

    /// <summary>
    /// Splits the path on '/' and returns true as soon as any segment fails
    /// Utilities.HasInvalidCharacters, e.g. "a/b?c" is checked as "a" then "b?c".
    /// </summary>
    private bool HasInvalidCharacters(string path)
    {
        bool returnValue = false;
        char[] pathArr = { '/' };
        string[] aliasParts = path.Split(pathArr);
        foreach (string part in aliasParts)
        {
            if (Utilities.HasInvalidCharacters(part))
            {
                returnValue = true;
                break;
            }
        }
        return returnValue;
    }

    /// <summary>
    /// Same per-segment scan against Utilities.IsDosReservedWord, so a reserved word is caught in
    /// any folder of the path, not only the last.
    /// </summary>
    private bool HasDosReservedWord(string path)
    {
        bool returnValue = false;
        char[] pathArr = { '/' };
        string[] aliasParts = path.Split(pathArr);
        foreach (string part in aliasParts)
        {
            if (Utilities.IsDosReservedWord(part))
            {
                returnValue = true;
                break;
            }
        }
        return returnValue;
    }
    /// <summary>
    /// BL Interface for Community aliasing
    /// </summary>
    public static string GetTarget(Uri Url, string urlAlias, string host, string fileExtension)
    {
        if (UrlAliasSettingsBL.IsCommunityAliasingEnabled == false)
            return string.Empty;
        string alias_target = string.Empty;
        char[] spliter = { '/' };
        long siteId = 0;
        // The last URL segment is lowercased and URL-decoded, e.g. "/members/Jo%20B.aspx" gives
        // "jo b.aspx".
        string last_urlparts = Url.Segments[Url.Segments.GetUpperBound(0)];   //last section of the url
        last_urlparts = System.Web.HttpUtility.UrlDecode(last_urlparts.ToLower());
        // Removing that segment from the alias leaves the folder part, and removing the extension
        // from the segment leaves the name. Alias "members/jo.aspx" with ".aspx" gives path
        // "members/", trimmed below to "members", and name "jo".
        string aliasPath = urlAlias.Replace(last_urlparts, string.Empty);  //remove last_urlparts from urlAlias
        string aliasName = last_urlparts.Replace(fileExtension, string.Empty);    //remove the file extension and save the result        
        siteId = UrlAliasCommunityDal.GetSiteId(host);

        if (aliasPath.EndsWith("/"))
        {
            aliasPath = aliasPath.TrimEnd(spliter);
        }
        if (UrlAliasSettingsBL.EnableCommunityCaching)
        {
            // The cache is keyed by site, full alias and extension; a miss or empty target falls
            // through to the database lookup.
            alias_target = UrlAliasCache.GetCommunityAliasTarget(siteId, urlAlias, fileExtension);
        }
        if (string.IsNullOrEmpty(alias_target))
        {
            UrlAliasCommunityData community = UrlAliasCommunityDal.GetTargetUrl(siteId, aliasPath, aliasName, fileExtension);
            alias_target = community.Target;
            // Only a found target is cached, so a missing alias is looked up in the database on
            // every request.
            if (UrlAliasSettingsBL.EnableCommunityCaching && string.IsNullOrEmpty(alias_target) == false)
            {
                UrlAliasCache.AddToCommunityCache(community);
            }
        }

        //show preserve query params if target found with query params
        if (string.IsNullOrEmpty(Url.Query) == false && string.IsNullOrEmpty(alias_target) == false)
        {
            // When the request has a query and a target was found, the target is split into path
            // and query. The two query strings are combined by the QueryStringAction setting and
            // appended to the path.
            Utilities.QuickLink targetUrl = new Utilities.QuickLink(alias_target);
            string partialQueryParams = Utilities.QueryAction(Url.Query,targetUrl.Query, UrlAliasSettingsBL.QueryStringAction);
            alias_target = targetUrl.Path + partialQueryParams;
        }

        return alias_target;
    }

    public static string GetUrlAliasForUser(long userId)
    {
        string returnValue = string.Empty;
        if (UrlAliasSettingsBL.IsCommunityAliasingEnabled == false)
            return returnValue;

        if (UrlAliasSettingsBL.EnableCommunityCaching)
        {
            // An empty cached value counts as a miss and falls through to the database.
            returnValue = UrlAliasCache.GetAliasForUser(userId);
        }
        if (string.IsNullOrEmpty(returnValue))
        {
            UrlAliasCommunityData community = UrlAliasCommunityDal.GetUserAlias(userId);
            // The alias name is returned, not a full path, and it is cached only when non-empty.
            returnValue = community.AliasName;
            if (UrlAliasSettingsBL.EnableCommunityCaching && string.IsNullOrEmpty(returnValue) == false)
            {
                UrlAliasCache.AddToCommunityCache(community);
            }

        }
        return returnValue;
    }
    public static string GetUrlAliasForGroup(long groupId)
    {
        string returnValue = string.Empty;
        if (UrlAliasSettingsBL.IsCommunityAliasingEnabled == false)
            return returnValue;

        if (UrlAliasSettingsBL.EnableCommunityCaching)
        {
            returnValue = UrlAliasCache.GetAliasForGroup(groupId);
        }
        if (string.IsNullOrEmpty(returnValue))
        {
            UrlAliasCommunityData community = UrlAliasCommunityDal.GetGroupAlias(groupId);
            returnValue = community.AliasName;
            if (UrlAliasSettingsBL.EnableCommunityCaching && string.IsNullOrEmpty(returnValue) == false)
            {
                UrlAliasCache.AddToCommunityCache(community);
            }

        }
        return returnValue;
    }

    public static List<UrlAliasCommunityData> GetListUser(long userId)
    {
        if (UrlAliasSettingsBL.IsCommunityAliasingEnabled == false)
        {
            return new List<UrlAliasCommunityData>();
        }
        else
        {
            // Unlike the single-alias lookups, the lists skip the cache and always read the DAL.
            return UrlAliasCommunityDal.GetUserAliasList(userId);
        }
    }
    public static List<UrlAliasCommunityData> GetListGroup(long groupId)
    {
        if (UrlAliasSettingsBL.IsCommunityAliasingEnabled == false)
        {
            return new List<UrlAliasCommunityData>();
        }
        else
        {
            return UrlAliasCommunityDal.GetGroupAliasList(groupId);
        }
    }
    public static void DeleteCommunityItemCache(long itemId, EkEnumeration.CommunityAliasType itemType)
    {
        UrlAliasCache.RemoveCommunityItem(itemId, itemType);
    }
    public static void ClearCache()
    {
        UrlAliasCache.ClearCache();
    }
    #endregion

    /// <summary>
    /// Each hook gets a new CmsEventArgs and the same data object, so a strategy can alter the row
    /// before it is written. Strategies run in list order, and an exception from one stops the rest
    /// and the write.
    /// </summary>
    private void OnBeforeAddAlias(UrlAliasCommunityData data)
    {
        foreach (UrlAliasingStrategy strategy in Strategies)
        {
            strategy.OnBeforeAddCommunityAlias(data, new Jallavik.Cms.Extensibility.CmsEventArgs());
        }
    }

    private void OnAfterAddAlias(UrlAliasCommunityData data)
    {
        foreach (UrlAliasingStrategy strategy in Strategies)
        {
            strategy.OnAfterAddCommunityAlias(data, new Jallavik.Cms.Extensibility.CmsEventArgs());
        }
    }

    private void OnBeforeUpdateAlias(UrlAliasCommunityData data)
    {
        foreach (UrlAliasingStrategy strategy in Strategies)
        {
            strategy.OnBeforeUpdateCommunityAlias(data, new Jallavik.Cms.Extensibility.CmsEventArgs());
        }
    }

    private void OnAfterUpdateAlias(UrlAliasCommunityData data)
    {
        foreach (UrlAliasingStrategy strategy in Strategies)
        {
            strategy.OnAfterUpdateCommunityAlias(data, new Jallavik.Cms.Extensibility.CmsEventArgs());
        }
    }

    private void OnBeforeDeleteAlias(long id)
    {
        foreach (UrlAliasingStrategy strategy in Strategies)
        {
            strategy.OnBeforeDeleteCommunityAlias(id, new Jallavik.Cms.Extensibility.CmsEventArgs());
        }
    }

    private void OnAfterDeleteAlias(long id)
    {
        foreach (UrlAliasingStrategy strategy in Strategies)
        {
            strategy.OnAfterDeleteCommunityAlias(id, new Jallavik.Cms.Extensibility.CmsEventArgs());
        }
    }

    /// <summary>
    /// Checks a community alias row, normalising newRow in place. The count of aliases of the row's
    /// community type drives the default-alias checks.
    /// </summary>
    private void ValidateRow(EkEnumeration.EditMode editMode, UrlAliasCommunityData newRow, UrlAliasCommunityData oldRow)
    {
        long aliasCount;
        char[] charTrim = { '/' };

        if (editMode == EkEnumeration.EditMode.Update || editMode == EkEnumeration.EditMode.Add)
        {
            // An empty extension is refused first, on both add and update.
            if (string.IsNullOrEmpty(newRow.FileExtension))
            {
                throw new DataException(ErrorMessages.EmptyFileExtension);
            }

            // Slashes are trimmed from both ends, e.g. "/members/" becomes "members".
            if (newRow.AliasPath.StartsWith("/"))
            {
                newRow.AliasPath = newRow.AliasPath.TrimStart(charTrim);
            }
            if (newRow.AliasPath.EndsWith("/"))
            {
                newRow.AliasPath = newRow.AliasPath.TrimEnd(charTrim);
            }

            //get the replacement character
            if (string.IsNullOrEmpty(newRow.ReplacementCharacter))
            {
                // An empty replacement character defaults to "_" and is then checked like any
                // other.
                newRow.ReplacementCharacter = "_";
            }

            if (!Utilities.IsValidAutoAliasSeperator(newRow.ReplacementCharacter))
            {
                throw new DataException(ErrorMessages.InValidSeperator);
            }

            if (HasInvalidCharacters(newRow.AliasPath))
            {
                throw new DataException(ErrorMessages.InValidCharactersMessage);
            }

            if (HasDosReservedWord(newRow.AliasPath))
            {
                throw new DataException(ErrorMessages.DosReservedName);
            }
        }


        if (editMode == EkEnumeration.EditMode.Add)
        {
            // On add, a row asking to be default is forced enabled. The first alias of its type
            // (count 0) becomes default and enabled whatever was asked.
            aliasCount = UrlAliasCommunityRW.GetCountForCommunityType(newRow.CommunityAliasType);
            if (newRow.IsDefault)
            {
                newRow.IsEnabled = true;
            }
            if (aliasCount == 0)
            {
                newRow.IsDefault = true;
                newRow.IsEnabled = true;
            }
        }

        if (editMode == EkEnumeration.EditMode.Update)
        {
            // On update, the checks run in order and the first failure throws. E.g. an old default
            // row saved enabled but not default fails with PrimaryEdit at count 3, but with
            // PrimaryMessage at count 1.
            aliasCount = UrlAliasCommunityRW.GetCountForCommunityType(newRow.CommunityAliasType);
            if (aliasCount == 1 && !newRow.IsDefault)
            {
                throw new DataException(ErrorMessages.PrimaryMessage);
            }
            if (oldRow.IsDefault && !newRow.IsEnabled)
            {
                throw new DataException(ErrorMessages.PrimaryDisable);
            }
            if (oldRow.IsDefault && !newRow.IsDefault)
            {
                throw new DataException(ErrorMessages.PrimaryEdit);
            }
            if (newRow.IsDefault && !newRow.IsEnabled)
            {
                throw new DataException(ErrorMessages.PrimaryDisable1);
            }
        }

        if (editMode == EkEnumeration.EditMode.Delete)
        {
            aliasCount = UrlAliasCommunityRW.GetCountForCommunityType(oldRow.CommunityAliasType);
            // With a count of 1 a default alias may be deleted, and a non-default alias passes at
            // any count.
            if (aliasCount > 1 && oldRow.IsDefault)
            {
                //Trying to delete the active primary alias when there are multiple aliases, not allowed
                throw new DataException(ErrorMessages.DeletePrimary);
            }
        }
    }
}
}
