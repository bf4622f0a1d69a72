/*
 * Reads user groups and group members from the database, using the connection string from the
 * request information. The list methods each pass a criteria object, a map from property enum to
 * column name and a source name to PopulateCommand. They then map the rows and copy the total
 * count from a second result set into the criteria's PagingInfo. IsUserInGroup instead calls a
 * stored procedure and reads one scalar. Each call opens and disposes its own connection, so calls
 * share only the request information.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Microsoft.VisualBasic;

namespace Jallavik.Cms.BusinessObjects.User.DataIO
{
    class UserGroupDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        public const UserGroupProperty UserIdProperty = UserGroupProperty.UserId;
        
        /// <summary>
        /// Private, so callers must supply request information through the other constructor.
        /// </summary>
        private UserGroupDal() : base(null) { }
        /// <summary>
        /// The request information supplies the connection string that every query here uses.
        /// </summary>
        public UserGroupDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Returns one page of groups matching the criteria and writes the total match count into
        /// criteria.PagingInfo.TotalRecords, so the criteria and its PagingInfo must not be null.
        /// </summary>
        public List<UserGroupData> GetList(Jallavik.Cms.UserGroupCriteria criteria)
        {
            List<UserGroupData> list = new List<UserGroupData>();
            // GetColumnMap builds a new dictionary on each call, so the entry added next affects
            // only this query.
            Dictionary<UserGroupProperty, string> columnMap = GetColumnMap();
            // Mapping Count lets the criteria refer to the usercount column, which
            // GetUserGroupDataFromReader reads whenever the result set has it.
            columnMap.Add(UserGroupProperty.Count, "usercount");
            try
            {
                using (System.Data.SqlClient.SqlConnection connection = new System.Data.SqlClient.SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (System.Data.SqlClient.SqlCommand command = connection.CreateCommand())
                    {
                        // The criteria prepares the command for the UserGroupList source with this
                        // column map, and the reading below expects the page rows first and a
                        // count row second.
                        criteria.PopulateCommand(command, columnMap, "UserGroupList");
                        connection.Open();
                        // CloseConnection ties the connection to the reader, so disposing the
                        // reader closes the connection before the outer using ends.
                        using (System.Data.Common.DbDataReader reader = command.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                list.Add(GetUserGroupDataFromReader(reader));
                            }

                            // The second result set must exist and hold a row whose first column
                            // is an Int32 total, or Read returns false and GetInt32 throws; for
                            // example, 45 matching groups shown 10 per page give 10 list entries
                            // and TotalRecords 45.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                // Rethrows the original exception unchanged, with its stack trace; the catch adds
                // no handling.
                throw;
            }
            return list;

        }
        /// <summary>
        /// Works like GetList but reads from cms_UserGroupListView and does not map Count; with no
        /// catch block, exceptions go straight to the caller.
        /// </summary>
        public List<UserGroupData> GetListForUser(UserGroupCriteria criteria)
        {
            List<UserGroupData> list = new List<UserGroupData>();
            Dictionary<UserGroupProperty, string> columnMap = GetColumnMap();
            using (System.Data.SqlClient.SqlConnection connection = new System.Data.SqlClient.SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (System.Data.SqlClient.SqlCommand command = connection.CreateCommand())
                {
                    criteria.PopulateCommand(command, columnMap, "cms_UserGroupListView");
                    connection.Open();
                    using (System.Data.Common.DbDataReader reader = command.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            list.Add(GetUserGroupDataFromReader(reader));
                        }

                        // Same contract as GetList: the total is the first column of the single
                        // row in the second result set.
                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }

            return list;
        }
        /// <summary>
        /// Asks the cms_IsUserInGroup stored procedure whether the user belongs to the group and
        /// converts its scalar result with ReadDbBool.
        /// </summary>
        public bool IsUserInGroup(long userId, long groupId)
        {
            bool blnResult = false;
            try
            {
                using (System.Data.SqlClient.SqlConnection connection = new System.Data.SqlClient.SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (System.Data.SqlClient.SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = "cms_IsUserInGroup";
                        command.CommandType = System.Data.CommandType.StoredProcedure;
                        // Both ids are passed as 8-byte Int64 input parameters, whose names must
                        // match the procedure's parameters.
                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@groupid", groupId, System.Data.DbType.Int64, 8));
                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@userId", userId, System.Data.DbType.Int64, 8));
                        connection.Open();
                        // ExecuteScalar yields the first column of the first row, which ReadDbBool
                        // turns into the result.
                        blnResult = EkFunctions.ReadDbBool(command.ExecuteScalar());
                    }
                }
            }
            catch
            {
                throw;
            }
            return blnResult;
        }
        /// <summary>
        /// Returns the members of one group, sorted by user name descending. Without pagingInfo,
        /// the criteria's own default paging applies. With it, the total is written back into that
        /// same object, so the caller can read TotalRecords after the call.
        /// </summary>
        public List<UserData> GetUserList(long groupId, PagingInfo pagingInfo=null)
        {
            UserGroupCriteria criteria = new UserGroupCriteria();
            criteria.AddFilter(UserGroupProperty.Id, CriteriaFilterOperator.EqualTo, groupId);
            criteria.OrderByField = UserGroupProperty.UserName;
            criteria.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
            if (pagingInfo != null)
            {
                criteria.PagingInfo = pagingInfo;
            }
            return GetUserListReader(criteria);
        }
        
        /// <summary>
        /// Maps one group row to UserGroupData by fixed column names, so the source must return all
        /// eight columns read unconditionally here.
        /// </summary>
        private UserGroupData GetUserGroupDataFromReader(System.Data.Common.DbDataReader reader)
        {
            UserGroupData group = new UserGroupData();
            group.Id = EkFunctions.ReadDbLong(reader["Usergroup_id"]);
            group.Name = EkFunctions.ReadDbString(reader["usergroup_name"]);
            group.Domain = EkFunctions.ReadDbString(reader["usergroup_domain"]);
            group.UserGroupDescription = EkFunctions.ReadDbString(reader["description"]);
            group.GroupPath = EkFunctions.ReadDbString(reader["usergroup_path"]);
            group.IsMemberShipGroup = EkFunctions.ReadDbBool(reader["IsMembershipGroup"]);
            group.UserId = EkFunctions.ReadDbLong(reader["user_id"]);
            group.GroupType = EkFunctions.ReadDbWholeNumber(reader["membership_group"]);
            // The check lets this mapper also serve sources that have no usercount column; there
            // UserCount keeps its default value.
            if (HasColumn(reader, "usercount"))
            {
                group.UserCount = EkFunctions.ReadDbWholeNumber(reader["usercount"]);
            }
            return group;
        }
        /// <summary>
        /// Maps each group property that criteria can filter or sort on to its column name; a fresh
        /// dictionary is returned each time so callers can add entries.
        /// </summary>
        private Dictionary<UserGroupProperty, String> GetColumnMap()
        {
            return new Dictionary<UserGroupProperty, String>{
                 {UserGroupProperty.Id, "Usergroup_id"},
                 {UserGroupProperty.CommunityGroupId, "community_group_id"},
                 {UserGroupProperty.Domain, "usergroup_domain"},
                 {UserGroupProperty.MemberShipGroup, "membership_group"},
                 {UserGroupProperty.IsMemberShipGroup, "IsMembershipGroup"},
                 {UserGroupProperty.Name, "usergroup_name"},
                 {UserGroupProperty.GroupPath, "usergroup_path"},
                 {UserGroupProperty.UserGroupDescription, "description"},
                 {UserGroupProperty.UserId, "user_id"}
             };
        }
        /// <summary>
        /// Linear, case-insensitive scan of the reader's field names; for example, a field named
        /// UserCount matches usercount.
        /// </summary>
        private bool HasColumn(System.Data.Common.DbDataReader reader, string columnName)
        {
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.GetName(i).ToLower() == columnName.ToLower())
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Runs a member query against vw_usergroup, maps each row to UserData and stores the
        /// paging total in criteria.PagingInfo as GetList does.
        /// </summary>
        private List<UserData> GetUserListReader(Jallavik.Cms.UserGroupCriteria criteria)
        {
            try
            {
                List<UserData> list = new List<UserData>();
                Dictionary<UserGroupProperty, string> columnMap = GetColumnMapForGetUserList();

                using (System.Data.SqlClient.SqlConnection connection = new System.Data.SqlClient.SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (System.Data.SqlClient.SqlCommand command = connection.CreateCommand())
                    {
                        criteria.PopulateCommand(command, columnMap, "vw_usergroup");
                        connection.Open();
                        using (System.Data.Common.DbDataReader reader = command.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                list.Add(GetUserDataFromReader(reader));
                            }
                            // The total comes from the second result set, which holds the
                            // count from the server.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }

                return list;
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Id maps to usergroup_id here, so the group-id filter from GetUserList compares against
        /// the group column of each membership row, while UserId and the other entries describe the
        /// member.
        /// </summary>
        private Dictionary<UserGroupProperty, String> GetColumnMapForGetUserList()
        {
            return new Dictionary<UserGroupProperty, String>{
                 {UserGroupProperty.UserId, "user_id"},
                 {UserGroupProperty.UserName, "user_name"},
                 {UserGroupProperty.FirstName, "first_name"},
                 {UserGroupProperty.LastName, "last_name"},
                 {UserGroupProperty.Email, "email_address1"},
                 {UserGroupProperty.DisplayName, "display_name"},
                 {UserGroupProperty.Avatar, "avatar"},
                 {UserGroupProperty.Address, "address"},
                 {UserGroupProperty.Latitude, "latitude"},
                 {UserGroupProperty.Longitude, "longitude"},
                 {UserGroupProperty.MemberShipUser, "membership_user"},
                 {UserGroupProperty.UserDeleted, "user_deleted"},
                 {UserGroupProperty.Id, "usergroup_id"}
             };
        }
        /// <summary>
        /// Maps one vw_usergroup row to UserData; latitude and longitude are read as doubles with 0
        /// as the fallback.
        /// </summary>
        private UserData GetUserDataFromReader(System.Data.Common.DbDataReader reader)
        {
            UserData user = new UserData();
            user.Id = EkFunctions.ReadDbLong(reader["user_id"]);
            user.Username = EkFunctions.ReadDbString(reader["user_name"]);
            user.FirstName = EkFunctions.ReadDbString(reader["first_name"]);
            user.LastName = EkFunctions.ReadDbString(reader["last_name"]);
            user.Email = EkFunctions.ReadDbString(reader["email_address1"]);
            user.DisplayName = EkFunctions.ReadDbString(reader["display_name"]);
            user.Avatar = EkFunctions.ReadDbString(reader["avatar"]);
            user.Address = EkFunctions.ReadDbString(reader["address"]);
            user.Latitude = EkFunctions.ReadDbDouble(reader["latitude"], 0);
            user.Longitude = EkFunctions.ReadDbDouble(reader["longitude"], 0);
            user.IsMemberShip = EkFunctions.ReadDbBool(reader["membership_user"]);
            user.IsDeleted = EkFunctions.ReadDbBool(reader["user_deleted"]);
            return user;
        }

    }
}
