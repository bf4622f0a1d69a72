/*
 * Reads and writes cross-sell and up-sell recommendations for catalog entries. Every public method
 * first checks IsCommerceEnabled and, when it is off, returns an empty object or list, or does
 * nothing. Most methods run a stored procedure through the inherited Command member and map each
 * result row with GetRecommendationFromReader. GetList works differently: it builds Criteria
 * filters and a where clause for CatalogDal.GetEntryList over a view, then turns the returned
 * entries into recommendations numbered from 1. The two TranslateRecommendationType overloads
 * convert between the database's group type code and RecommendationType. Failures are logged and
 * rethrown.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Each database method assigns a fresh command to the inherited Command member inside a using
    /// block, so after any call that member refers to the disposed command of the most recent call.
    /// </summary>
    public class RecommendationDal : CommerceDal
    {
        #region Constructor

        public RecommendationDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion

        /// <summary>
        /// Gets the cross-sell group of an entry.
        /// </summary>
        /// <param name="entryId">The entry</param>
        public EntryGroupData GetCrossSellGroup(long entryId)
        {
            // This is returned unchanged when commerce is disabled or the procedure yields no row,
            // so callers get an empty group rather than null.
            var group = new EntryGroupData();
            if (IsCommerceEnabled() == false)
            {
                return group;
            }

            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    // Command belongs to the base class and is disposed when this block ends.
                    using (Command = GetInitializedDBCommand(connection))
                    {
                        Command.CommandText = Proc_getCrossSellGrp;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(InParameter("entryid", entryId, DbType.Int64, 8));
                        connection.Open();

                        // CloseConnection closes the connection as soon as the reader is disposed,
                        // even before the outer using disposes it.
                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // Only the first row is used; any further rows the procedure returns
                            // are ignored.
                            if (reader.Read())
                            {
                                group = this.GetEntryGroupFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged here and then rethrown with "throw;", which keeps the
                // original stack trace for the caller.
                EkException.LogException(ex);
                throw;
            }

            return group;
        }

        /// <summary>
        /// Follows the same path as GetCrossSellGroup and differs only in the procedure it calls;
        /// it returns an empty group when commerce is off or no row comes back.
        /// </summary>
        public EntryGroupData GetUpSellGroup(long entryId)
        {
            var group = new EntryGroupData();
            if (IsCommerceEnabled() == false)
            {
                return group;
            }

            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(connection))
                    {
                        Command.CommandText = Proc_UpSellGroup_Get;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(InParameter("entryid", entryId, DbType.Int64, 8));
                        connection.Open();

                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            if (reader.Read())
                            {
                                group = this.GetEntryGroupFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return group;
        }

        /// <summary>
        /// Gets a recommendation by its id.
        /// </summary>
        /// <param name="recommendationId">The id of the recommendation.</param>
        /// <returns>The recommendation.</returns>
        public RecommendationItemData GetRecommendationById(long recommendationId)
        {
            // Stays as the default instance when no row matches the id, so callers must check its
            // fields rather than test for null.
            var recommendation = new RecommendationItemData();
            if (IsCommerceEnabled() == false)
            {
                return recommendation;
            }

            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(connection))
                    {
                        Command.CommandText = Proc_getRecById;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(InParameter("recommendationid", recommendationId, DbType.Int64, 8));
                        connection.Open();

                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            if (reader.Read())
                            {
                                recommendation = this.GetRecommendationFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return recommendation;
        }

        /// <summary>
        /// Returns one item for each row the procedure yields, and an empty list when commerce is
        /// off or nothing matches.
        /// </summary>
        public List<RecommendationItemData> GetRecommendationsByEntry(long entryId, long entryLanguage, int type, long currencyId)
        {
            var itemList = new List<RecommendationItemData>();
            if (IsCommerceEnabled() == false)
            {
                return itemList;
            }

            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(connection))
                    {
                        Command.CommandText = Proc_Recommendation_Get;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(InParameter("entryid", entryId, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("entrylang", entryLanguage, DbType.Int64, 8));
                        // The site's default content language is sent alongside the requested
                        // language, so the procedure receives both values.
                        Command.Parameters.Add(InParameter("defaultlang", this.m_objRI.DefaultContentLanguage, DbType.Int64, 8));
                        // The type is passed through as the caller's raw int and is not run
                        // through TranslateRecommendationType.
                        Command.Parameters.Add(InParameter("recommendationtype", type, DbType.Int32, 4));
                        Command.Parameters.Add(InParameter("currencyId", currencyId, DbType.Int64, 8));
                        connection.Open();

                        using (DbDataReader reader = Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                // A row whose "type" column names no CatalogEntryType member makes
                                // Enum.Parse throw inside the mapper; that exception is logged and
                                // rethrown below.
                                itemList.Add(this.GetRecommendationFromReader(reader));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return itemList;
        }

        /// <summary>
        /// Unlike the other read methods, this one calls no stored procedure here and delegates the
        /// query to CatalogDal. The ref paging argument both supplies the page request and receives
        /// the paging state after the query.
        /// </summary>
        public List<RecommendationItemData> GetList(long entryId, long entryLanguage, EkEnumeration.RecommendationType type, long currencyId, ref PagingInfo paging)
        {
            if (IsCommerceEnabled() == false)
            {
                return new List<RecommendationItemData>();
            }

            Criteria<EntryProperty> criteria = new Criteria<EntryProperty>();
            string whereClause = string.Empty;
            var columnMap = GetEntryColumnMap();
            // The caller's paging object goes into the criteria, so page size and page number
            // apply to the catalog query.
            criteria.PagingInfo = paging;
            List<EntryData> entryList = new List<EntryData>();

            columnMap.Add(EntryProperty.MainEntryId, "mainentry_id");
            columnMap.Add(EntryProperty.TypeId, "type_id");

            // A page size of 0 is replaced with 1000 before the query, so a caller that leaves
            // RecordsPerPage unset still gets rows.
            if (paging.RecordsPerPage == 0)
            {
                criteria.PagingInfo.RecordsPerPage = 1000;
            }

            // Filter for language
            criteria.AddFilter(EntryProperty.LanguageId, CriteriaFilterOperator.EqualTo, entryLanguage);

            // Filter for currency
            criteria.AddFilter(EntryProperty.CurrencyId, CriteriaFilterOperator.EqualTo, currencyId);

            //Filter out archived items that were past the archive date
            criteria.AddFilter(EntryProperty.XmlConfig, CriteriaFilterOperator.EqualTo, false);

            // The entry id and the numeric group code are formatted straight into SQL text; for
            // entryId 42 and CrossSell the clause reads "mainentry_id = 42 AND type_id = "
            // followed by the code that the enum overload of TranslateRecommendationType returns
            // for CrossSell.
            whereClause = string.Format("mainentry_id = {0} AND type_id = {1}", entryId, TranslateRecommendationType(type));
            // The columns "mainentry_id" and "type_id" used in the where clause are the ones added
            // to the column map above, and rows are sorted by itm_disp_order so the list keeps the
            // stored display order.
            entryList = new CatalogDal(this.m_objRI).GetEntryList(criteria, columnMap, View_EntryRecommendationList, whereClause, "itm_disp_order ASC");
            // Passes back to the caller, through the ref parameter, the paging object that the
            // criteria holds once the catalog query has run.
            paging = criteria.PagingInfo;
            // The requested type is stamped on every item, because the entries themselves carry no
            // recommendation type.
            return ConvertRecommendations(entryList, type);
        }

        /// <summary>
        /// Returns the same instance it was given, with Id set from the procedure's output
        /// parameter; when commerce is off it returns a new empty item instead.
        /// </summary>
        public RecommendationItemData AddRecommendation(RecommendationItemData recommendation)
        {
            if (IsCommerceEnabled() == false)
            {
                return new RecommendationItemData();
            }

            try
            {
                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(connection))
                    {
                        Command.CommandText = Proc_addEGrpItm;
                        Command.CommandType = CommandType.StoredProcedure;
                        // The output parameter is seeded with the current Id; the procedure's
                        // value replaces it after execution.
                        Command.Parameters.Add(OutParameter("itemid", recommendation.Id, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("groupid", recommendation.GroupId, DbType.String, 50));
                        Command.Parameters.Add(InParameter("entryid", recommendation.EntryId, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("disporder", recommendation.DisplayOrder, DbType.Int32, 4));
                        connection.Open();
                        Command.ExecuteNonQuery();
                        // The new item id is copied back into the caller's object so the returned
                        // instance can be used for later updates.
                        recommendation.Id = EkFunctions.ReadDbLong(Command.Parameters["itemid"].Value);
                    }
                }
            }
            catch (SqlException ex)
                {
                // Only SqlException is caught: the caller's object gets Id 0 before the rethrow,
                // so a failed insert never leaves a stale id. Other exceptions pass through with
                // no logging and no reset.
                recommendation.Id = 0;
                EkException.LogException(ex);
                throw;
            }

            return recommendation;
        }

        public void UpdateRecommendation(RecommendationItemData recommendation)
        {
            try
            {
                // Here the commerce check sits inside the try, but the effect matches the other
                // methods: it returns before any database work.
                if (IsCommerceEnabled() == false)
                {
                    return;
                }

                using (DbConnection connection = this.GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(connection))
                    {
                        Command.CommandText = Proc_updEGrpItm;
                        Command.CommandType = CommandType.StoredProcedure;
                        // The item id chooses the row to update and is sent as input only, unlike
                        // AddRecommendation.
                        Command.Parameters.Add(InParameter("itemid", recommendation.Id, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("groupid", recommendation.GroupId, DbType.String, 50));
                        Command.Parameters.Add(InParameter("entryid", recommendation.EntryId, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("disporder", recommendation.DisplayOrder, DbType.Int32, 4));
                        connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                // A failed update also sets the caller's object to Id 0, so that object no longer
                // identifies the stored row.
                recommendation.Id = 0;
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Parses a dbreader for entry data.
        /// </summary>
        /// <param name="reader">The dbreader.</param>
        /// <returns>The parsed object.</returns>
        private RecommendationItemData GetRecommendationFromReader(DbDataReader reader)
        {
            // Maps the current row of an open reader and never calls Read itself; the row must
            // carry every column named below, including pricing columns for
            // GetSinglePriceFromReader.
            RecommendationItemData recommendation = new RecommendationItemData();
            recommendation.Id = EkFunctions.ReadDbLong(reader["item_id"]);
            recommendation.GroupId = EkFunctions.ReadDbLong(reader["group_id"]);
            recommendation.EntryId = EkFunctions.ReadDbLong(reader["related_id"]);
            recommendation.EntryLanguage = EkFunctions.ReadDbLong(reader["related_language"]);
            // The stored type_id goes through the int overload, so any code other than the
            // CrossSell group code becomes Upsell.
            recommendation.Type = this.TranslateRecommendationType((EkFunctions.ReadDbWholeNumber(reader["type_id"])));
            recommendation.Title = EkFunctions.ReadDbString(reader["content_title"]);
            recommendation.Image = EkFunctions.ReadDbString(reader["image"]);
            // A thumbnail is derived only for a non-empty image path; otherwise ImageThumbnail
            // keeps its default.
            if (recommendation.Image != "")
            {
                recommendation.ImageThumbnail = EkFunctions.GetThumbnailForContent(recommendation.Image);
            }
            recommendation.Html = EkFunctions.ReadDbString(reader["content_html"]);
            recommendation.Summary = EkFunctions.ReadDbString(reader["content_teaser"]);

            // The "type" column must hold a CatalogEntryType member name; Enum.Parse throws
            // ArgumentException on any other string, including an empty one.
            recommendation.EntryType = (EkEnumeration.CatalogEntryType)Enum.Parse(typeof(EkEnumeration.CatalogEntryType), EkFunctions.ReadDbString(reader["type"]));
            recommendation.Pricing = GetSinglePriceFromReader(reader);
            // The item's Quicklink, set next, is the site path from m_objRI joined directly to the
            // row's filename, with no separator added.
            recommendation.DisplayOrder = EkFunctions.ReadDbWholeNumber(reader["itm_disp_order"], 1);
            //convert url to quicklink
            recommendation.Quicklink = this.m_objRI.SitePath + EkFunctions.ReadDbString(reader["filename"]);

            return recommendation;
        }

        /// <summary>
        /// Maps database group codes to RecommendationType: only an exact match with
        /// EntryGroupType.CrossSell gives CrossSell, and every other value, unknown codes included,
        /// gives Upsell.
        /// </summary>
        private EkEnumeration.RecommendationType TranslateRecommendationType(int type)
        {
            if (type == (int)EkEnumeration.EntryGroupType.CrossSell)
            {
                return EkEnumeration.RecommendationType.CrossSell;
            }
            else
            {
                return EkEnumeration.RecommendationType.Upsell;
            }
        }

        /// <summary>
        /// Copies catalog entries into recommendation items in list order. DisplayOrder is the
        /// position in this list, not a stored value, so three entries get 1, 2 and 3, and each
        /// page of GetList starts again at 1.
        /// </summary>
        private List<RecommendationItemData> ConvertRecommendations(List<EntryData> entryList, EkEnumeration.RecommendationType type)
        {
            int counter = 1;
            List<RecommendationItemData> recommendationList = new List<RecommendationItemData>();

            foreach (EntryData entry in entryList)
            {
                RecommendationItemData recommendation = new RecommendationItemData();
                // Id and GroupId stay 0 because these items are built from catalog entries, not
                // from stored group item rows.
                recommendation.Id = 0;
                recommendation.GroupId = 0;
                recommendation.EntryId = entry.Id;
                recommendation.EntryLanguage = entry.LanguageId;
                recommendation.Type = type;
                recommendation.Title = entry.Title;
                recommendation.Image = entry.Image;
                // As in the reader mapping, the thumbnail is copied only when an image path is
                // present.
                if (recommendation.Image != "")
                {
                    recommendation.ImageThumbnail = entry.ImageThumbnail;
                }
                recommendation.Html = entry.Html;
                recommendation.Summary = entry.Summary;
                recommendation.EntryType = entry.EntryType;
                recommendation.Pricing = entry.Pricing;
                recommendation.DisplayOrder = counter;
                recommendation.Quicklink = entry.Quicklink;
                // Media is filled only on this path; items built by GetRecommendationFromReader
                // leave it unset.
                recommendation.Media = entry.Media;
                recommendationList.Add(recommendation);
                counter++;
            }

            return recommendationList;
        }

        /// <summary>
        /// Translated the RecommendationType enum to an int for DB operations.
        /// </summary>
        /// <param name="type">The RecommendationType enum.</param>
        /// <returns>An int for DB operations.</returns>
        private int TranslateRecommendationType(EkEnumeration.RecommendationType type)
        {
            if (type == EkEnumeration.RecommendationType.CrossSell)
            {
                return EkEnumeration.EntryGroupType.CrossSell.GetHashCode();
            }
            else
            {
                return EkEnumeration.EntryGroupType.UpSell.GetHashCode();
            }
        }
    }
}
