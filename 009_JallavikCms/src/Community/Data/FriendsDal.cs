using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Community.Data
{
    /// <summary>
    /// Handles data access for members
    /// </summary>
    /// <seealso cref="BaseBusinessDal"/>
    public class FriendsDal : BaseBusinessDal
    {
        /// <summary>
        /// This class is not used, but must be hidden to mask other applictions from overriding the behavior
        /// </summary>
        private FriendsDal()
            : base(null)
        {
        }


        /// <summary>
        /// For interally overridden behavior.
        /// </summary>
        /// <param name="requestInformation"></param>
        public FriendsDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {            
        }


        /// <summary>
        /// Reads the friend rows from the first result set, then the total record count from the
        /// second.
        /// </summary>
        public List<FriendsData> GetList(FriendsCriteria criteria)
        {
            Log.WriteStartMethod();
            List<FriendsData> friendsDataList = new List<FriendsData>();

            Dictionary<FriendsProperty, string> columnMap = GetColumnMap();

            
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // The query runs against cms_friendslistview, using the column map for
                        // filter and sort names.
                        criteria.PopulateCommand(cmd, columnMap, "cms_friendslistview");
                        conn.Open();

                        using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                friendsDataList.Add(GetFriendsDataFromReader(reader));
                            }

                            // in order to get the results out of the multiple select statements stored in the sproc,
                            // the reader must be advanced to the next result
                            reader.NextResult();
                            // The second result set must hold a row, or GetInt32 below throws.
                            reader.Read();

                            // because the paging values are also a result, they may be obtained here
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
            return friendsDataList;
        }
        /// <summary>
        /// Moves a Friend from one category to another category
        /// </summary>
        /// <param name="friendData">friend data, must include the taxonomy_id and friend's user_id</param>
        public void UpdateFriend(FriendsData friendData)
        {
            Log.WriteStartMethod();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandText = "cms_movefriend";
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirid", friendData.TaxonomyId, DbType.Int64));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("friendid", friendData.FriendUserId, DbType.Int64));
                        // The caller's id is passed as the owner, so only the caller's own friend
                        // entries are moved.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", RequestInformation.CallerId, DbType.Int64));
                        conn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            finally
            {
                // The end of the method is logged on every exit, including when an exception is
                // thrown.
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets friends data from reader.
        /// </summary>
        /// <param name="reader">reader object</param>
        /// <returns>FriendsData object that contains the reader information</returns>
        private FriendsData GetFriendsDataFromReader(DbDataReader reader)
        {
            // Null ids are read as 0. Null text columns are handled by ReadDbString.
            FriendsData newFriendsData = new FriendsData()
            {
                UserId = EkFunctions.ReadDbLongNumber(reader["userid"], 0),
                TaxonomyId = EkFunctions.ReadDbLongNumber(reader["child_taxonomy_id"], 0),
                FriendUserId = EkFunctions.ReadDbLongNumber(reader["friendid"], 0),
                Avatar = EkFunctions.ReadDbString(reader["avatar"]),
                DisplayName = EkFunctions.ReadDbString(reader["display_name"]),
                Email = EkFunctions.ReadDbString(reader["email_address1"]),
                LastName = EkFunctions.ReadDbString(reader["last_name"]),
                Username = EkFunctions.ReadDbString(reader["user_name"]),
                FirstName = EkFunctions.ReadDbString(reader["first_name"]),
            };
            return newFriendsData;
        }

        /// <summary>
        /// Gets the column map.  These refer directly to the viewCmsUserRoot view objects
        /// </summary>
        /// <returns>dictionary that has member ordinals and column keys</returns>
        private Dictionary<FriendsProperty, string> GetColumnMap()
        {
            // The keys are the names the criteria may filter or sort on. Path and name are
            // available for filtering but are not read into FriendsData.
            var columnMap = new Dictionary<FriendsProperty, string>()
            {
                { FriendsProperty.UserId , "userId" },
                { FriendsProperty.FriendUserId , "friendid" },
                { FriendsProperty.TaxonomyId , "child_taxonomy_id" },
                { FriendsProperty.TaxonomyPath , "child_taxonomy_path" },
                { FriendsProperty.TaxonomyName , "child_taxonomy_name" },
                { FriendsProperty.Avatar , "avatar" },
                { FriendsProperty.DisplayName , "display_name" },
                { FriendsProperty.Email , "email_address1" },
                { FriendsProperty.LastName , "last_name" },
                { FriendsProperty.Username , "user_name" },
                { FriendsProperty.FirstName , "first_name" },
            };

            return columnMap;
        }
    }
}
