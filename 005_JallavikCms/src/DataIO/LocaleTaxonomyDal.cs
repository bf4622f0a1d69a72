/*
 * Queries localization data for a taxonomy or folder through stored procedures and turns the
 * result rows into in-memory lists. GetList reads mixed taxonomy rows, maps each row's item type
 * and content type to a LocalizableCmsObjectType, and collapses runs of adjacent rows for the same
 * object into one LocalizableItem carrying all of its language ids. The three locale-id methods
 * share one shape: they run a procedure and collect the positive LanguageId values. Every method
 * opens and closes its own connection from RequestInformation.ConnectionString, so they keep no
 * state between calls and can be called in any order.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.DataIO
{
    internal class LocaleTaxonomyDal : BaseBusinessDal
    {
        /// <summary>
        /// The request information passed to the base supplies the connection string that every
        /// query in this class reads.
        /// </summary>
        public LocaleTaxonomyDal(EkRequestInformation requestInformation) :base(requestInformation) { }

        private LocaleTaxonomyDal() : base(null) { }

        /// <summary>
        /// Returns a list of LocalizableItems that are included within the taxonomy 
        /// and within the a specific language.
        /// </summary>
        /// <param name="taxonomyId"></param>
        /// <param name="taxonomyRecursive"></param>
        /// <param name="languageId">This language id is used to look at the override relationships. Results will never include this languageId.</param>
        /// <returns></returns>
        public List<LocalizableItem> GetList(long taxonomyId, int languageId, bool taxonomyRecursive)
        {
            var returnData = new List<LocalizableItem>();
            // Holds the item currently being filled. It lives outside the read loop so that
            // consecutive rows for the same object append to one item instead of each creating its
            // own.
            LocalizableItem oItem = null;
            // Any exception from opening the connection, running the procedure or reading a column
            // is swallowed. The caller then gets whatever items were built before the failure,
            // possibly an empty list, and cannot tell a failure apart from a taxonomy with no
            // matching rows.
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "l10n_taxonomy_GetList";
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@LocaleTaxonomyId", taxonomyId);
                        cmd.Parameters.AddWithValue("@LanguageId", languageId);
                        cmd.Parameters.AddWithValue("@TaxonomyRecursive", taxonomyRecursive);
                        conn.Open();
                        // CloseConnection makes disposing the reader also close the connection;
                        // the enclosing using on the connection disposes it again either way.
                        using (SqlDataReader sdr = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (sdr.Read())
                            {
                                var itemType = (EkEnumeration.TaxonomyItemType)EkFunctions.ReadIntegerValue(sdr["ItemType"]);
                                var localizableType = LocalizableCmsObjectType.Unknown;
                                var itemLanguageId = EkFunctions.ReadIntegerValue(sdr["ItemLanguageId"]);
                                // The language check sets the starting value, and the switch below
                                // can only clear it, never set it. A row whose ItemLanguageId
                                // reads as 0 or less is therefore never added, whatever its item
                                // type.
                                var addItem = (itemLanguageId > 0);
                                // Stays true for every case except StaticXmlConfig, which is added
                                // but flagged as not localizable.
                                var isLocalizable = true;
                                int contentType;
                                switch (itemType)
                                {
                                    case (EkEnumeration.TaxonomyItemType.Content):
                                        // A missing ContentType reads as -1, which matches none of
                                        // the codes below, so such a row falls into the final else
                                        // and is dropped.
                                        contentType = EkFunctions.ReadIntegerValue(sdr["ContentType"], -1);
                                        // Example: contentType 2 gives ContentHtml, 102 falls in
                                        // the 101 to 103 range and gives ContentXml, 3333 gives
                                        // Analytics, and 5 matches nothing and is dropped.
                                        if ((1 == contentType) || (2 == contentType))
                                        {
                                            localizableType = LocalizableCmsObjectType.ContentHtml;
                                        }
                                        else if ((8 == contentType) || (104 == contentType) || (contentType >= 101 && contentType <= 103))
                                        {
                                            localizableType = LocalizableCmsObjectType.ContentXml;
                                        }
                                        else if (3333 == contentType)
                                        {
                                            localizableType = LocalizableCmsObjectType.Analytics;
                                        }
                                        else
                                        {
                                            addItem = false;   // not localizable
                                        }
                                        break;
                                    case (EkEnumeration.TaxonomyItemType.Folder):
                                        // Folders use the same HTML and XML code groups as content
                                        // but have no 3333 branch, so a folder row with that code
                                        // is dropped.
                                        contentType = EkFunctions.ReadIntegerValue(sdr["ContentType"], -1);
                                        if ((1 == contentType) || (2 == contentType))
                                        {
                                            localizableType = LocalizableCmsObjectType.FolderHtml;
                                        }
                                        else if ((8 == contentType) || (104 == contentType) || (contentType >= 101 && contentType <= 103))
                                        {
                                            localizableType = LocalizableCmsObjectType.FolderXml;
                                        }
                                        else
                                        {
                                            addItem = false;   // not localizable
                                        }
                                        break;
                                    case (EkEnumeration.TaxonomyItemType.StaticXmlConfig):
                                        // Kept in the results with its own type but with
                                        // isLocalizable false, unlike every other accepted case.
                                        isLocalizable = false;
                                        localizableType = LocalizableCmsObjectType.StaticXmlConfig;
                                        break;
                                    case (EkEnumeration.TaxonomyItemType.DynamicXmlConfig):
                                        localizableType = LocalizableCmsObjectType.StaticXmlConfig;
                                        break;
                                    case (EkEnumeration.TaxonomyItemType.DynamicWidget):
                                        localizableType = LocalizableCmsObjectType.DynamicWidget;
                                        break;
                                    case (EkEnumeration.TaxonomyItemType.StaticWidget):
                                        localizableType = LocalizableCmsObjectType.StaticWidget;
                                        break;
                                    case (EkEnumeration.TaxonomyItemType.Menu):
                                        localizableType = LocalizableCmsObjectType.Menu;
                                        break;
                                    // Any other taxonomy item type is left out of the results.
                                    default:
                                        addItem = false;
                                        break;
                                }
                                if (addItem)
                                {
                                    var thisOId = EkFunctions.ReadDbLong(sdr["ItemId"]);
                                    // A new item starts when nothing has been built yet or when
                                    // the type or ItemId differs from the last added item.
                                    // Example: rows (Content, 7, lang 2), (Content, 7, lang 3),
                                    // (Menu, 7, lang 2) give two items, Content 7 with [2, 3] and
                                    // Menu 7 with [2]. Merging relies on the procedure returning
                                    // an object's rows next to each other: rows A, B, A produce
                                    // two separate A items. Dropped rows leave oItem unchanged, so
                                    // A, a dropped row, then A still merge.
                                    if ((null == oItem) || (oItem.LocalizableType != localizableType) || (oItem.Id != thisOId))
                                    {
                                        //start new item.
                                        oItem = new LocalizableItem(localizableType, isLocalizable, thisOId, new List<int>());
                                        returnData.Add(oItem);
                                    }
                                    // Language ids are appended in row order, and a repeated id is
                                    // not filtered out.
                                    oItem.LanguageIds.Add(itemLanguageId);
                                }
                            } // while sdr.read().
                        }
                    }
                }
            }
            catch (System.Exception)
            {
            }
            return returnData;
        }
        /// <summary>
        /// Returns a list of locale ids that are located within the taxonomy.
        /// This does not recurse.
        /// </summary>
        /// <param name="taxonomyId"></param>
        /// <param name="languageId"></param>
        /// <returns></returns>
        public List<int> GetLocaleIdList(long taxonomyId, int languageId)
        {
            // Exceptions are swallowed as in GetList, so a failure returns the ids read so far.
            var returnData = new List<int>();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Shares the procedure with the three-argument overload but sends no
                        // @TaxonomyRecursive, so the procedure's own default for that parameter
                        // applies.
                        cmd.CommandText = "l10n_taxonomy_GetLocales";
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@LocaleTaxonomyId", taxonomyId);
                        cmd.Parameters.AddWithValue("@LanguageId", languageId);
                        conn.Open();
                        using (SqlDataReader sdr = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (sdr.Read())
                            {
                                int itemLanguageId = EkFunctions.ReadIntegerValue(sdr["LanguageId"]);
                                // Only positive language ids are kept; a row reading as 0 or less
                                // is skipped, and duplicates are kept in row order.
                                if (itemLanguageId > 0)
                                {
                                    returnData.Add(itemLanguageId);
                                }
                            } // while sdr.read().
                        }
                    }
                }
            }
            catch (System.Exception)
            {
            }
            return returnData;
        }

        /// <summary>
        /// Returns a list of locale ids that are located within the taxonomy.
        /// </summary>
        /// <param name="taxonomyId"></param>
        /// <param name="languageId"></param>
        /// <param name="taxonomyRecursive"></param>
        /// <returns></returns>
        public List<int> GetLocaleIdList(long taxonomyId, int languageId, bool taxonomyRecursive)
        {
            var returnData = new List<int>();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "l10n_taxonomy_GetLocales";
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@LocaleTaxonomyId", taxonomyId);
                        cmd.Parameters.AddWithValue("@LanguageId", languageId);
                        // The one difference from the two-argument overload: the caller chooses
                        // whether the procedure includes child taxonomies.
                        cmd.Parameters.AddWithValue("@TaxonomyRecursive", taxonomyRecursive);
                        conn.Open();
                        using (SqlDataReader sdr = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (sdr.Read())
                            {
                                int itemLanguageId = EkFunctions.ReadIntegerValue(sdr["LanguageId"]);
                                if (itemLanguageId > 0)
                                {
                                    returnData.Add(itemLanguageId);
                                }
                            } // while sdr.read().
                        }
                    }
                }
            }
            catch (System.Exception)
            {
            }
            return returnData;
        }

        /// <summary>
        /// Returns a list of locale ids for the given folder.
        /// </summary>
        /// <param name="folderId"></param>
        /// <param name="languageId"></param>
        /// <returns></returns>
        public List<int> GetLocaleIdListForFolder(long folderId, int languageId)
        {
            var returnData = new List<int>();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Looks up locales by folder id instead of taxonomy id. The positive-id
                        // filter and the swallowed exceptions match the taxonomy overloads.
                        cmd.CommandText = "l10n_taxonomy_GetLocalesForFolder";
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@FolderId", folderId);
                        cmd.Parameters.AddWithValue("@LanguageId", languageId);
                        conn.Open();
                        using (SqlDataReader sdr = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (sdr.Read())
                            {
                                int itemLanguageId = EkFunctions.ReadIntegerValue(sdr["LanguageId"]);
                                if (itemLanguageId > 0)
                                {
                                    returnData.Add(itemLanguageId);
                                }
                            } // while sdr.read().
                        }
                    }
                }
            }
            catch (System.Exception)
            {
            }
            return returnData;
        }
    }
}
