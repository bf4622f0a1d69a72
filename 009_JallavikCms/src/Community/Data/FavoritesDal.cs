/*
 * Reads favorite items from a list view through criteria that build their own command, and moves a
 * favorite to another taxonomy. GetList uses GetColumnMap to name the view column for each
 * criteria property, and GetFavoriteFromReader to turn each row into an object. It also writes the
 * total record count back into the criteria's paging info. Update first calls GetList to load the
 * stored item by Id, then runs an update procedure only when the taxonomy differs. Every call
 * opens its own connection from the request's connection string.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.Community.Data
{
    /// <summary>
    /// Handles data access for favorites
    /// </summary>
    /// <seealso cref="BaseBusinessDal"/>
    internal class FavoritesDal : BaseBusinessDal
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        private FavoritesDal()
            : base(null)
        {
        }
        /// <summary>
        /// Constructor that includes Jallavik request information
        /// </summary>
        /// <param name="requestInformation">object that stores Jallavik request information</param>
        public FavoritesDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        /// <summary>
        /// Returns the current page of favorites and also sets criteria.PagingInfo.TotalRecords, so
        /// callers read the total from the criteria they passed, not from the list.
        /// </summary>
        public List<FavoriteItemData> GetList(FavoriteItemCriteria criteria)
        {
            var favoriteItemDataList = new List<FavoriteItemData>();
            // The map tells PopulateCommand which view column stands for each property.
            Dictionary<FavoriteItemProperty, string> columnMap = GetColumnMap();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        criteria.PopulateCommand(cmd, columnMap, "cms_FavoritesListView");
                        conn.Open();

                        // CloseConnection ties the connection to the reader, so it closes when the
                        // reader is disposed.
                        using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                favoriteItemDataList.Add(GetFavoriteFromReader(reader));
                            }

                            // in order to get the results out of the multiple select statements stored in the sproc,
                            // the reader must be advanced to the next result
                            reader.NextResult();
                            // The second result set must hold one row whose first column is the
                            // total number of matches; GetInt32(0) throws if that row is absent.
                            reader.Read();

                            // because the paging values are also a result, they may be obtained here
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }

                    }
                }
            }
            catch (SqlException ex)
            {
                // Error 402 is handled only when a Description filter is present: EqualTo and
                // NotEqualTo become ArgumentExceptions that keep the SQL error as the inner
                // exception, while any other operator, or no Description filter, rethrows the
                // original SqlException.
                if (ex.Number == 402)
                {
                    CriteriaFilter<FavoriteItemProperty> descriptionFilter = criteria.FindFieldFilter(FavoriteItemProperty.Description);

                    if (null != descriptionFilter)
                    {
                        //  data conversion errors occur for the Description field in 402
                        //  so we need to catch and either handle them at this level or let 
                        //  them bubble up to the method level for custom handling

                        if (descriptionFilter.Operator == CriteriaFilterOperator.EqualTo)
                        {
                            throw new ArgumentException("FilterOperator.EqualTo cannot be used on large text fields (such as 'Description' field).  Try using FilterOperator.StartsWith, FilterOperator.EndsWith, or FilterOperator.Contains instead.", ex);
                        }

                        if (descriptionFilter.Operator == CriteriaFilterOperator.NotEqualTo)
                        {
                            throw new ArgumentException("FilterOperator.NotEqualTo is not supported on large text fields (such as 'Description' field).", ex);
                        }
                    }

                    // if you get this far with the description field, you need to let
                    // the code bubble up higher for more analysis
                    throw;
                }
                else
                {
                    throw;
                }
            }
            catch
            {
                throw;
            }

            // An empty list is returned when no rows match; TotalRecords is still set from the
            // second result.
            return favoriteItemDataList;
        }
        /// <summary>
        /// Sets favorites' settings
        /// </summary>
        /// <param name="favoriteItemData">favorite data</param>
        public void Update(FavoriteItemData favoriteItemData)
        {
            // Loads the stored favorite by Id so its current taxonomy can be compared; the paging
            // totals that GetList sets on this local criteria are discarded.
            var favoriteItemCriteria = new FavoriteItemCriteria();
            #region criteria
            favoriteItemCriteria.AddFilter(FavoriteItemProperty.Id, CriteriaFilterOperator.EqualTo, favoriteItemData.Id);
            #endregion

            List<FavoriteItemData> retrievedData = this.GetList(favoriteItemCriteria);
            if (retrievedData.Count > 0)
            {
                // Only a taxonomy change is written; Title, Description, Url and other fields are
                // never sent. Nothing happens when no row matches the Id or the taxonomy is
                // unchanged.
                if (retrievedData[0].TaxonomyId != favoriteItemData.TaxonomyId)
                {
                    try
                    {
                        using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                        {
                            using (SqlCommand cmd = conn.CreateCommand())
                            {
                                // The item is identified by ObjectId, not by the favorite's Id,
                                // and moves to the new TaxonomyId.
                                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyId", favoriteItemData.TaxonomyId, DbType.Int32));
                                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyItemId", favoriteItemData.ObjectId, DbType.Int32));
                                cmd.CommandText = "cms_updateFavorite";
                                cmd.CommandType = CommandType.StoredProcedure;

                                conn.Open();
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                    catch
                    {
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// The column names read here must match those in GetColumnMap; renaming a view column
        /// means changing both.
        /// </summary>
        private FavoriteItemData GetFavoriteFromReader(DbDataReader reader)
        {
            FavoriteItemData favoriteItemData = new FavoriteItemData();

            favoriteItemData.Id = EkFunctions.ReadDbLong(reader["ID"]);
            favoriteItemData.UserId = EkFunctions.ReadDbLong(reader["user_id"]);
            favoriteItemData.Url = EkFunctions.ReadDbString(reader["favorite_uri"]);
            favoriteItemData.Title = EkFunctions.ReadDbString(reader["Title"]);
            favoriteItemData.Description = EkFunctions.ReadDbString(reader["FavDescription"]);
            favoriteItemData.ObjectId = EkFunctions.ReadDbLong(reader["ObjectId"]);
            // ObjectType is parsed from text: a null column gives an empty string, so int.Parse
            // throws FormatException, while Enum.ToObject accepts any integer, including values
            // FavoriteType does not name.
            favoriteItemData.ObjectType = ((FavoriteType)Enum.ToObject(typeof(FavoriteType), int.Parse(reader["taxonomy_item_type"].ToString())));
            favoriteItemData.TaxonomyId = EkFunctions.ReadDbLong(reader["taxonomy_id"]);

            return favoriteItemData;
        }

        /// <summary>
        /// Builds a new dictionary on each call; Description maps to FavDescription, the same name
        /// the reader uses.
        /// </summary>
        private Dictionary<FavoriteItemProperty, string> GetColumnMap()
        {
            return new Dictionary<FavoriteItemProperty, string>()
            {
                { FavoriteItemProperty.Id , "ID" },
                { FavoriteItemProperty.UserId , "user_id" },
                { FavoriteItemProperty.Description , "FavDescription" },
                { FavoriteItemProperty.Title , "Title" },
                { FavoriteItemProperty.Url , "favorite_uri" },
                { FavoriteItemProperty.ObjectType , "taxonomy_item_type" },
                { FavoriteItemProperty.TaxonomyId , "taxonomy_id" },
                { FavoriteItemProperty.ObjectId , "ObjectId" }
            };
        }

    }
}
