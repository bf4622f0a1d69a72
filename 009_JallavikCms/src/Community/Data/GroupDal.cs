/*
 * Reads and writes community groups in SQL Server for the request context given to the
 * constructor, which supplies the connection string, current user id and content languages. Most
 * public methods first check that the license enables community groups and return an empty or
 * default value when it does not; CreateGroup throws instead. Each call then opens its own
 * connection, runs one stored procedure or parameterized query, and maps rows through
 * GetGroupFromReader, GetTableDataFromReader, GetUserFromReader or GetDirectoryFromReader. Group
 * admins are kept in a usergroup named after the group id plus "_Administrator", which the admin
 * methods and the group readers look up on separate connections. Paged methods report totals
 * through a recordsaffected output parameter or a second result set.
 */
#region

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Linq;
using System.Net;
using Jallavik.ASM.AssetConfig;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO.LicenseManager;

#endregion

namespace Jallavik.Cms.Community.Data
{
    #region GroupDal

    /// <summary>
    ///     Data layer object for Group
    /// </summary>
    public class GroupDal : CommunityDal
    {
        #region Constructor

        /// <summary>
        ///     Default constructor which passes the reference of ecmrequestinformation to its base class.
        /// </summary>
        /// <param name="requestInformation">Ecmrequestinformation</param>
        public GroupDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        
        #endregion

        #region Members

        #region Constants

        #region Procedures

        #region For Updates

        /// <summary>
        ///     Procedure used for inserting a new group
        /// </summary>
        private const string PROC_GROUP_CREATE = "cms_createcommunitygroup";

        /// <summary>
        ///     Procedure used for update or save of group item
        /// </summary>
        private const string PROC_GROUP_UPDATE = "cms_updatecommunitygroup";


        /// <summary>
        ///     Procedure used to send a request to update the taxonomy.
        /// </summary>
        private const string PROC_GROUP_UPDATE_ACTIONREQUEST = "cms_updateactionrequest";

        /// <summary>
        ///     Procedure used for deleting a group
        /// </summary>
        private const string PROC_GROUP_DELETE = "cms_deletecommunitygroup";

        /// <summary>
        ///     Procedure used for assigning a given community id to an jallavik object in a particular language
        /// </summary>
        private const string PROC_GROUP_ADD_OBJECT = "cms_addcommunitygroupobject";

        #endregion

        #region For Permissions

        /// <summary>
        ///     Procedure used for security check if user is a group user
        /// </summary>
        private const string PROC_GROUP_ISUSER = "cms_iscommunityuser";

        /// <summary>
        ///     Procedure used for security check if user is a group admin
        /// </summary>
        private const string PROC_GROUP_ISADMIN = "cms_iscommunitygroupadmin";

        #endregion

        #region For Group Retrieval

        /// <summary>
        ///     Procedure used for getting details of a Group item with a given id
        /// </summary>
        private const string PROC_GROUP_GET = "cms_getcommunitygroup";
        /// <summary>
        /// Stored procedure run by GetGroupAdmin with only the group id; only its first row is
        /// read, and it goes through GetUserFromReader, so that row must carry every user column
        /// that method reads, including non-null latitude and longitude.
        /// </summary>
        private const string PROC_GROUPADMIN_GET = "cms_getgroupadmin";

        /// <summary>
        ///     Procedure used for getting details of a list of Group item with a list of given ids
        /// </summary>
        private const string PROC_GROUP_GETLIST = "cms_getcommunitygroupbylist";

        /// <summary>
        ///     Procedure used for getting all of group and enables a filter by parents and also a search text
        /// </summary>
        private const string PROC_GROUP_GETALL = "cms_getallcommunitygroup";

        /// <summary>
        ///     Procedure used for getting all of group orders by assigned type
        /// </summary>
        private const string PROC_GROUP_GETPOPULAR = "cms_getalltopcommunitygroup";

        /// <summary>
        ///     Procedure used for getting all of group assigned to a given object
        /// </summary>
        private const string PROC_GROUP_GETALL_ASSIGNED = "cms_getassignedgroups";

        /// <summary>
        ///     Procedure used for getting all of group not yet assigned to a given object
        /// </summary>
        private const string PROC_GROUP_GETALL_UNASSIGNED = "cms_getunassignedgroups";

        /// <summary>
        ///     Procedure used for getting all of user/s not null of a given group
        /// </summary>
        private const string PROC_GROUP_GETALL_USERS = "cms_getallcommunityusers";

        /// <summary>
        ///     Procedure used for getting all of user/s not in a given group
        /// </summary>
        private const string PROC_GROUP_GETALL_NONUSERS = "cms_getallusersnotincommunity";

        /// <summary>
        ///     Procedure used for getting all of group items in a given directory
        /// </summary>
        private const string PROC_GROUP_GETALL_BYDIRECTORY = "cms_getallgroupsbydir";

        /// <summary>
        ///     Procedure used for loading a group directory with its subdirectories and groups
        /// </summary>
        private const string PROC_GROUP_LOAD_DIRECTORY = "cms_loadgroupdir";

        #endregion

        #region For Utility

        /// <summary>
        ///     Procedure used getting status of the given user in a given group
        /// </summary>
        private const string PROC_GROUP_MEMBERSTATUS = "cms_getgroupmemberstatus";

        /// <summary>
        ///     Procedure used for getting folder id of a given object
        /// </summary>
        private const string PROC_GROUP_FOLDERIDBYGROUP = "cms_getcommunityfolderid";

        /// <summary>
        /// Stored procedure whose single scalar value GetCommunityGroupBlog converts to a blog id;
        /// a null scalar becomes 0 through Convert.ToInt64, the same value returned for an
        /// unlicensed site.
        /// </summary>
        private const string PROC_GROUP_GETBLOGID = "cms_getcommunitygroupblogid";

        /// <summary>
        /// Stored procedure run by GetCommunityGroupBoard through the inherited connection and
        /// command helpers rather than a hand-built SqlCommand; its scalar result is converted to
        /// the board id.
        /// </summary>
        private const string PROC_GROUP_GETBOARDID = "cms_getcommunitygroupboardid";

        #endregion

        #region For Community Group Admins

        /// <summary>
        /// Adds one user to one usergroup. AssignCommunityGroupAdmins calls it twice per user, once
        /// with the admin usergroup id and once with the member usergroup id, passing parameters
        /// named groupid and userid.
        /// </summary>
        private const string PROC_GROUP_ASSIGNADMINS = "cms_AddUserToGroup";
        /// <summary>
        /// Removes one user from one usergroup. It takes parameters named usergroup_id and user_id,
        /// not the groupid and userid names used by the add procedure, so the two cannot share
        /// parameter-building code.
        /// </summary>
        private const string PROC_GROUP_REMOVEADMINS = "cms_DeleteUserFromGroup";
        private const string PROC_GROUP_GETALLADMINS = "cms_getallusersbygroup";

        #endregion
        /// <summary>
        /// Looks up a folder belonging to a community group by folder name;
        /// GetCommunityGroupFolderId passes both values and converts the scalar result to a folder
        /// id.
        /// </summary>
        private const string PROC_GROUP_GETFOLDERID = "cms_GetGroupFolderId";

        /// <summary>
        /// Returns the taxonomy id tied to a community group as a single scalar;
        /// GetCommunityGroupTaxonomyId converts a null result to 0.
        /// </summary>
        private const string PROC_GROUP_GETTAXONOMYID = "cms_GetGroupTaxonomyId";

        #endregion Procedures

        #endregion Constants

        #endregion Members

        #region Public Methods

        #region Overrides

        #endregion Overrides

        #region Insert

        /// <summary>
        ///     Inserts a new group and updates the community id by reference
        /// </summary>
        /// <param name="group">GroupData</param>
        public long CreateGroup(CommunityGroupData group)
        {
            // Stays 0 until the output parameter has been read after a successful execution; the
            // general catch below uses that 0 to decide whether the creation warning goes to the
            // event log.
            long id = 0;
            int languageID = 0;

            // Unlike most public methods here, creation does not return a default on an unlicensed
            // site: it throws, so a caller never receives an id of 0 just because the feature is
            // off.
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                throw new Exception("com: Licensekey does not have this feature.");
            }

            // Language sent with the new group: the request's content language when it is
            // positive, otherwise the site default. For example, ContentLanguage 0 with
            // DefaultContentLanguage 3 sends 3, and ContentLanguage 5 sends 5 whatever the default
            // is.
            if (m_objRI.ContentLanguage > 0)
            {
                languageID = m_objRI.ContentLanguage;
            }
            else
            {
                languageID = m_objRI.DefaultContentLanguage;
            }
            // Both catch blocks sit outside the using blocks, so by the time either runs the
            // command and connection have already been disposed.
            try
            {
                // A new connection per call, opened only after every parameter is built, so a
                // failure while building parameters never opens it.
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_CREATE;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("groupid", group.Id, DbType.Int64, 8));
                        // The groupid parameter just above is in/out: group.Id goes in and the id
                        // the procedure assigns is read back after execution. The string
                        // parameters here take their size from the value's Length, so Name,
                        // ShortDescription, LongDescription, Image, Location and Category must not
                        // be null; a null one throws NullReferenceException before the connection
                        // opens, which the general catch rewraps.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupname", group.Name, DbType.String,
                            group.Name.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupparentid", group.ParentId, DbType.Int64,
                            8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupshortdesc", group.ShortDescription,
                            DbType.String,
                            group.ShortDescription.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("grouplongdesc", group.LongDescription,
                            DbType.String,
                            group.LongDescription.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupimage", group.Image, DbType.String,
                            group.Image.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupenroll", group.Enroll, DbType.Boolean, 1));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("grouplocation", group.Location, DbType.String,
                            group.Location.Length));
                        // The creator falls back to the current request user when the group has no
                        // positive CreatedUser. Example: CreatedUser 0 with request user 12 sends
                        // 12; CreatedUser 8 sends 8 whoever is making the request.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", (group.CreatedUser > 0) ? group.CreatedUser : this.m_objRI.UserId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupcategory", group.Category, DbType.String,
                            group.Category.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("enabledistribute", group.EnableDistributeToSite, DbType.Boolean, 1));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("enablecalendar", group.EnableCalendar, DbType.Boolean, 1));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("enabletodolist", group.EnableTodoList, DbType.Boolean, 1));
                        // Uses the language chosen above, never 0 unless both the content language
                        // and the site default are 0.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", languageID, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("allowmemberstofolder", group.AllowMembersToManageFolders, DbType.Boolean, 1));
                        
                        // The three email fields guard against null by sending size 0, so group
                        // email settings are optional at creation, unlike the other string fields
                        // above.
                        cmd.Parameters.Add(
                            SqlDbParameter.SqlInParameter("emailaddress",
                                group.EmailAddress,
                                DbType.String, group.EmailAddress == null ? 0 : group.EmailAddress.Length));

                        cmd.Parameters.Add(
                            SqlDbParameter.SqlInParameter("emailaccount",
                                group.EmailAccountName,
                                DbType.String, group.EmailAccountName == null ? 0 : group.EmailAccountName.Length));

                        cmd.Parameters.Add(
                            SqlDbParameter.SqlInParameter("emailaccountpassword",
                                group.EmailPassword,
                                DbType.String, group.EmailPassword == null ? 0 : group.EmailPassword.Length));

                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("emailenabled", group.EnableGroupEmail,
                            DbType.Boolean, 1));

                        cmd.Parameters.Add(
                            SqlDbParameter.SqlInParameter("senddocumentsenabled",
                                group.EnableDocumentsInNotifications, DbType.Boolean, 1));
                        // siteAddress is the name of the machine running this code, from
                        // Dns.GetHostName, sent with a fixed size of 1000; SaveGroup and
                        // DeleteGroup send the same value.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000));
                        // The hidden flag is sent on creation; GetList later uses the stored
                        // group_hidden column to limit who sees such groups.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("grouphidden", group.Hidden, DbType.Boolean, 1));

                        // Open the connection
                        conn.Open();

                        // Execute the command
                        cmd.ExecuteNonQuery();

                        // Assign the output values to the Community data access object passed by reference
                        id = Convert.ToInt64(cmd.Parameters["groupid"].Value);

                        // Runs only after the output id has been read, so it receives the new
                        // group's id rather than 0.
                        AddWorkToService(id, Convert.ToInt32(ActionToPerform.Category));
                    }
                }
            }
            catch (SqlException dbException)
            {
                // Database errors are wrapped with their message and original exception and handed
                // to EkException.ThrowException; the event log warning in the next catch does not
                // run for them.
                EkException.ThrowException(new ApplicationException(dbException.Message, dbException));
            }
            catch (Exception e)
            {
                // A non-zero id means the row was created and the failure came later, so the
                // creation warning is written only while id is still 0.
                if (id == 0)
                {
                    EkException.WriteToEventLog(Errors.Group_ErrorCreating + "\nError:" + e,
                        EventLogEntryType.Warning);
                }
                // Only the message text is carried into the new ApplicationException; the caught
                // exception is not attached as its inner exception.
                throw new ApplicationException(e.Message);
            }
            return id;
        }

        /// <summary>
        /// Adds each listed user to both the group's admin usergroup and its member usergroup, so
        /// every admin is also a member. The two usergroup ids are resolved first, each on its own
        /// connection, and then one connection and one command are reused for two procedure calls
        /// per user. An empty list opens the connection and runs nothing. The method only adds:
        /// users already in the admin usergroup but missing from the list stay there. An unlicensed
        /// site returns without work.
        /// </summary>
        public void AssignCommunityGroupAdmins(long communityGroupId, List<long> userIds)
        {
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return;
            }

            try
            {

                // The admin usergroup is the one named after the group id plus "_Administrator";
                // the member usergroup is another usergroup with the same community group id. A
                // lookup that finds nothing gives 0, and that 0 is still passed to the procedure.
                long communityAdminGroupId = GetCommunityAdminGroupId(communityGroupId);
                long groupId = GetCommunityUserGroupId(communityGroupId);

                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_ASSIGNADMINS;

                        // Opened once before the loop and reused for every call, which keeps the
                        // cost to one connection however many users are listed.
                        conn.Open();

                        // With three users this runs six procedure calls in sequence. There is no
                        // transaction around the loop, so a failure part way through leaves the
                        // users already processed added.
                        for (int i = 0; i < userIds.Count; i++)
                        {
                            // Clearing is needed because the same command is executed again and
                            // again; without it the second Add of groupid would put a duplicate
                            // parameter name into the collection.
                            cmd.Parameters.Clear();
                            // Add the parameters to the command
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", communityAdminGroupId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", userIds[i], DbType.Int64, 8));
                            cmd.ExecuteNonQuery();

                            // Add the parameters to the command
                            cmd.Parameters.Clear();
                            // Second call for the same user, now with the member usergroup id, so
                            // the user ends up in both usergroups.
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", userIds[i], DbType.Int64, 8));
                            cmd.ExecuteNonQuery();
                        }                        
                    }
                }
            }
            catch (SqlException dbException)
            {
                // SQL failures keep the original exception as inner; other failures below keep
                // only the message.
                EkException.ThrowException(new ApplicationException(dbException.Message, dbException));
            }
            catch (Exception e)
            {
                throw new ApplicationException(e.Message);
            }
        }

        /// <summary>
        /// Removes each listed user from the group's admin usergroup only. Membership in the member
        /// usergroup is left alone, so a removed admin stays a member. One connection and one
        /// command are reused for all removals, an empty list runs nothing, and an unlicensed site
        /// returns without work.
        /// </summary>
        public void RemoveCommunityGroupAdmins(long communityGroupId, List<long> userIds)
        {
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return;
            }

            try
            {

                // Only the admin usergroup id is needed here; if the lookup returns 0 that value
                // is passed to every removal unchanged.
                long communityAdminGroupId = GetCommunityAdminGroupId(communityGroupId);

                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_REMOVEADMINS;

                        conn.Open();

                        for (int i = 0; i < userIds.Count; i++)
                        {
                            // Parameters are cleared on every pass because the command is reused;
                            // this procedure expects usergroup_id and user_id rather than the
                            // groupid and userid names the add procedure takes.
                            cmd.Parameters.Clear();
                            // Add the parameters to the command
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("usergroup_id", communityAdminGroupId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("user_id", userIds[i], DbType.Int64, 8));
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
            }
            catch (SqlException dbException)
            {
                EkException.ThrowException(new ApplicationException(dbException.Message, dbException));
            }
            catch (Exception e)
            {
                throw new ApplicationException(e.Message);
            }
        }

        /// <summary>
        /// Finds the usergroup whose community_group_id matches and whose name is the group id
        /// followed by "_Administrator"; for community group 42 the name searched is
        /// "42_Administrator". When no row matches, ExecuteScalar returns null and Convert.ToInt64
        /// turns that into 0; with several matches the first row's value is used. An unlicensed
        /// site also gets 0.
        /// </summary>
        public long GetCommunityAdminGroupId(long communityGroupId)
        {
            long groupId = 0;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return groupId;
            }
            try
            {
                using (SqlConnection conn = new SqlConnection(this.m_objRI.ConnectionString))
                {
                    // A parameterized text query rather than a stored procedure. Opening the
                    // connection before adding the parameters is fine because nothing is sent
                    // until ExecuteScalar.
                    using (SqlCommand cmd = new SqlCommand("select usergroup_id from usergroups where community_group_id =@groupid and usergroup_name =@groupname", conn))
                    {
                        conn.Open();
                        cmd.Parameters.Add("@groupid", SqlDbType.BigInt).Value = communityGroupId;
                        // The name is built by concatenating the long id with a suffix, so stored
                        // usergroup names must use the same plain decimal form, with no padding or
                        // separators.
                        cmd.Parameters.Add("@groupname", SqlDbType.NVarChar).Value = communityGroupId + "_Administrator";

                        groupId = Convert.ToInt64(cmd.ExecuteScalar());
                    }
                }
            }
            catch (SqlException dbException)
            {
                EkException.ThrowException(new ApplicationException(dbException.Message, dbException));
            }
            catch (Exception e)
            {
                throw new ApplicationException(e.Message);
            }

            return groupId;
        }

        /// <summary>
        /// Returns the member usergroup: the usergroup with the same community_group_id whose name
        /// differs from the admin name. For group 42 it skips "42_Administrator" and takes the
        /// first remaining row; no remaining row gives 0. The query has no ORDER BY, so if a group
        /// had several non-admin usergroups the database decides which one comes first.
        /// </summary>
        public long GetCommunityUserGroupId(long communityGroupId)
        {
            long groupId = 0;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return groupId;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.m_objRI.ConnectionString))
                {
                    using (SqlCommand cmd = new SqlCommand("select usergroup_id from usergroups where community_group_id =@groupid and usergroup_name <> @groupname", conn))
                    {
                        conn.Open();
                        cmd.Parameters.Add("@groupid", SqlDbType.BigInt).Value = communityGroupId;
                        cmd.Parameters.Add("@groupname", SqlDbType.NVarChar).Value = communityGroupId + "_Administrator";

                        // Null from ExecuteScalar, meaning no row, converts to 0 here as in the
                        // admin lookup.
                        groupId = Convert.ToInt64(cmd.ExecuteScalar());
                    }
                }
            }
            catch (SqlException dbException)
            {
                EkException.ThrowException(new ApplicationException(dbException.Message, dbException));
            }
            catch (Exception e)
            {
                throw new ApplicationException(e.Message);
            }

            return groupId;
        }

        /// <summary>
        /// Returns the users of the group's admin usergroup, after resolving that usergroup id with
        /// GetCommunityAdminGroupId on a separate connection. GetGroupFromReader and
        /// GetTableDataFromReader call this once per group row when admin lists are requested, each
        /// time opening two more connections. An unlicensed site or a group with no admins gives an
        /// empty list.
        /// </summary>
        public List<UserData> GetAllCommunityGroupAdmins(long communityGroupId)
        {
            List<UserData> userDataList = new List<UserData>();

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return userDataList;
            }

            try
            {
                // Two round trips per call: this lookup on its own connection, then the procedure
                // on the connection below.
                long groupId = GetCommunityAdminGroupId(communityGroupId);

                using (SqlConnection conn = new SqlConnection(this.m_objRI.ConnectionString))
                {
                    using (SqlCommand cmd = new SqlCommand(PROC_GROUP_GETALLADMINS, conn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        // When the admin usergroup was not found the id is 0, and the result is
                        // whatever the procedure returns for usergroup 0.
                        cmd.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = groupId;

                        conn.Open();
                        using (SqlDataReader dataReader = cmd.ExecuteReader())
                        {
                            while (dataReader.Read())
                            {
                                // Only id, first name, last name and display name are filled.
                                // Username and Avatar stay at their defaults. The group reader
                                // takes them from its own row when that row's admin is this user.
                                userDataList.Add(
                                    new UserData
                                    {
                                        Id = Convert.ToInt64(dataReader["user_id"]),
                                        FirstName = Convert.ToString(dataReader["first_name"]),
                                        LastName = Convert.ToString(dataReader["last_name"]),
                                        DisplayName = Convert.ToString(dataReader["display_name"])
                                    });
                            }
                        }
                    }
                }

                // The normal exit. The return after the catch blocks is reached only if
                // EkException.ThrowException returns instead of throwing, and then hands back
                // whatever rows had been read before the failure.
                return userDataList;
            }
            catch (SqlException dbException)
            {
                EkException.ThrowException(new ApplicationException(dbException.Message, dbException));
            }
            catch (Exception e)
            {
                throw new ApplicationException(e.Message);
            }

            return userDataList;

        }

        public void AddWorkToService(long userId, int actionTaken)
        {
        }
        #endregion Insert

        #region Update

        /// <summary>
        ///     Updates an existing group.
        ///     Does not update community id and language id, the community id will be supplied.
        /// </summary>
        /// <param name="group"></param>
        public void SaveGroup(CommunityGroupData group)
        {
            // The license check comes first, so on an unlicensed site neither the group row nor
            // its admins are touched.
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return;
            }

            try
            {
                // First step: the action-request procedure gets the group id and the admin id on
                // its own connection, before the group row is updated. If it fails, the update and
                // admin assignment below do not run.
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_UPDATE_ACTIONREQUEST;

                        // group.GroupAdmin must be non-null here and in the update below, since
                        // both read its Id; a null one is caught by the general catch and reported
                        // as an update error.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", group.GroupId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("adminid", group.GroupAdmin.Id, DbType.Int64, 8));

                        // Open the connection
                        conn.Open();

                        // Execute the command
                        cmd.ExecuteNonQuery();
                    }
                }

                // Second step, on a new connection. The two steps share no transaction, so a
                // failure here leaves the action request already sent.
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_UPDATE;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", group.GroupId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupparentid", group.ParentId, DbType.Int64,
                            8));
                        // As in CreateGroup, the non-email strings take their size from Length and
                        // must not be null; only the email fields below are null-guarded.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupname", group.Name, DbType.String,
                            group.Name.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupshortdesc", group.ShortDescription,
                            DbType.String,
                            group.ShortDescription.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("grouplongdesc", group.LongDescription,
                            DbType.String,
                            group.LongDescription.Length));

                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupimage", group.Image, DbType.String,
                            group.Image.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupenroll", group.Enroll, DbType.Boolean, 1));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("grouphidden", group.Hidden, DbType.Boolean, 1));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("grouplocation", group.Location, DbType.String,
                            group.Location.Length));
                        // The admin id sent to both procedures comes from GroupAdmin, while the
                        // admins assigned at the end come from Admins or Admin; these can name
                        // different users.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("adminid", group.GroupAdmin.Id, DbType.Int64,
                            8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("enabledistribute", group.EnableDistributeToSite, DbType.Boolean, 1));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("enablecalendar", group.EnableCalendar, DbType.Boolean, 1));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("enabletodolist", group.EnableTodoList, DbType.Boolean, 1));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("allowmemberstofolder", group.AllowMembersToManageFolders, DbType.Boolean, 1));
                        cmd.Parameters.Add(
                            SqlDbParameter.SqlInParameter("emailaddress",
                                group.EmailAddress,
                                DbType.String, group.EmailAddress == null ? 0 : group.EmailAddress.Length));

                        cmd.Parameters.Add(
                            SqlDbParameter.SqlInParameter("emailaccount",
                                group.EmailAccountName,
                                DbType.String, group.EmailAccountName == null ? 0 : group.EmailAccountName.Length));

                        cmd.Parameters.Add(
                            SqlDbParameter.SqlInParameter("emailaccountpassword",
                                group.EmailPassword,
                                DbType.String, group.EmailPassword == null ? 0 : group.EmailPassword.Length));

                        cmd.Parameters.Add(
                            SqlDbParameter.SqlInParameter("emailenabled",
                                group.EnableGroupEmail, DbType.Boolean, 1));

                        cmd.Parameters.Add(
                            SqlDbParameter.SqlInParameter("senddocumentsenabled",
                                group.EnableDocumentsInNotifications, DbType.Boolean, 1));
                        // Same host name value as CreateGroup and DeleteGroup send.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000));

                        // Open the connection
                        conn.Open();
                        
                        // Execute the command
                        cmd.ExecuteNonQuery();

                        // Reached only after the update procedure has run, with the group's
                        // GroupId.
                        AddWorkToService(group.GroupId, Convert.ToInt32(ActionToPerform.Category));
                    }
                }

                // Third step: collect the users to place in the group's admin and member
                // usergroups.
                List<Int64> userIdList = new List<Int64>();

                // A non-empty Admins list wins over the single Admin. Example: Admins holding
                // users 4 and 9 assigns both; a null or empty Admins with Admin.Id 0 and request
                // user 12 assigns only 12; Admin.Id 5 assigns 5.
                if (group.Admins != null
                    && group.Admins.Count > 0)
                {
                    group.Admins.ForEach(delegate(UserData userData) { userIdList.Add(userData.Id); });
                }
                else
                {
                    userIdList.Add((group.Admin.Id > 0) ? group.Admin.Id : this.RequestInformation.UserId);
                }

                // Keyed by group.Id, while the two procedures above used group.GroupId; both must
                // identify the same group for the admins to land on the updated one. The call only
                // adds users, so admins left out of the list keep their admin usergroup
                // membership.
                this.AssignCommunityGroupAdmins(group.Id, userIdList);
            }
            catch (SqlException dbException)
            {
                EkException.ThrowException(new ApplicationException(dbException.Message, dbException));
            }
            catch (Exception e)
            {
                // Non-SQL failures, including a null GroupAdmin or a null string field, are
                // reported with the generic update message and the original exception as inner.
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorUpdating, e));
            }
        }

        

        /// <summary>
        ///     Assign a specific Jallavik Object to a given group
        /// </summary>
        /// <param name="groupId"></param>
        /// <param name="objectId"></param>
        /// <param name="objectType"></param>
        public void AddGroupObject(Int64 groupId, Int64 objectId, Int32 objectType)
        {
            // Links an object, given by id and numeric type, to a group in the request's content
            // language, recording the current user. The language is used as it stands, with none
            // of the default-language fallback CreateGroup applies, so a content language of 0 is
            // sent as 0.
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_ADD_OBJECT;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("objectid", objectId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("objecttype", objectType, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", m_objRI.ContentLanguage, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", m_objRI.UserId, DbType.Int64, 8));

                        // Open the connection
                        conn.Open();

                        // Execute the command
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception e)
            {
                // Every failure, SQL or not, is wrapped with the same update message; there is no
                // separate SqlException branch in this method.
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorUpdating, e));
            }
        }

        #endregion Update

        #region Delete

        /// <summary>
        ///     This deletes a Community Group and all associated objects
        /// </summary>
        /// <param name="groupId">Id of Group to delete</param>
        public void DeleteGroup(Int64 groupId)
        {
            // Deletion is a single procedure call with the group id and host name; anything
            // removed beyond the group row is up to that procedure, since this method sends
            // nothing else.
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_DELETE;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000));

                        // Open the connection
                        conn.Open();

                        // Execute the command
                        cmd.ExecuteNonQuery();

                        AddWorkToService(groupId, Convert.ToInt32(ActionToPerform.Delete));
                    }
                }
            }
            catch (Exception e)
            {
                // Failures are reported with the delete message and the original exception kept as
                // inner.
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorDeleting, e));
            }
        }

        #endregion Delete

        #region Select

        #region Retrieval by Criteria

        /// <summary>
        ///     Gets a collection of Community Group
        /// </summary>
        /// <returns></returns>
        public List<CommunityGroupData> GetList(Criteria<CommunityGroupProperty> criteria)
        {
            // Builds the SQL through the criteria object, then rewrites it so hidden groups are
            // returned only to users the database function lets see them. The command text is
            // normalized and lowercased so a fixed "from ... where" marker can be found with
            // IndexOf. Rows come from the first result set; if a second set exists, its first
            // integer becomes the total record count. There is no license check and no catch
            // block, so database errors reach the caller unwrapped.
            List<CommunityGroupData> resultList = new List<CommunityGroupData>();

            Dictionary<CommunityGroupProperty, string> columnMap = GetColumnMap();

            var returnAdminList = false;
            // Only the CommunityGroupCriteria subtype carries ReturnAdminList; any other criteria
            // leaves it false, so no per-row admin lookups run.
            var communityGroupCriteria = criteria as CommunityGroupCriteria;

            if (null != communityGroupCriteria)
            {
                returnAdminList = communityGroupCriteria.ReturnAdminList;
            }

            // Pages are 1-based; a page of 0 is changed to 1 on the caller's own criteria object
            // before the SQL is built, and the caller sees that change afterwards.
            if (criteria.PagingInfo.CurrentPage == 0)
            {
                criteria.PagingInfo.CurrentPage = 1;
            }

            using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    // spoof the command
                    criteria.PopulateCommand(cmd, columnMap, "cms_CommunityGroupListView");
                    // Newlines become spaces, runs of three and then two spaces shrink, and the
                    // text is lowercased. For example "SELECT *" then a line break then "FROM
                    // cms_CommunityGroupListView WHERE x" becomes "select * from
                    // cms_communitygrouplistview where x". When a marker is found, the command is
                    // replaced by this lowercased copy, so all of its text is sent in lowercase.
                    string qryCms = cmd.CommandText.Replace(Environment.NewLine, " ")
                        .Replace("   ", " ")
                        .Replace("  ", " ")
                        .ToLowerInvariant();

                    // perserve the CommunityData/bypass procedure criteria
                    string SearchCriteriaWithoutPrivate =
                        "from cms_communitygrouplistview where (group_hidden = 0 OR (group_hidden = 1 AND dbo.cms_CanViewCommunityGroup(group_id, @requestingUserId) = 1)) ";

                    // The marker is lowercase because it is searched in the lowercased text.
                    string SearchCriteria = "from cms_communitygrouplistview where";

                    // A SELECT cannot start with this marker, so a result above 0 means found.
                    // When the criteria produced a WHERE clause, "AND " is appended so the
                    // original conditions follow the filter: "where x = 1" becomes "where (hidden
                    // filter) AND x = 1".
                    int keepTheseCriteria = qryCms.IndexOf(SearchCriteria);

                    if (keepTheseCriteria > 0)
                        SearchCriteriaWithoutPrivate += "AND ";
                    else
                    {
                        //if the criteria is blank, then the select has no where clause, so the hidden filter is added after the view name.
                        SearchCriteria = "from cms_communitygrouplistview";
                        // The fallback marker is the view name alone, so the filter text, which
                        // brings its own WHERE, is placed straight after it.
                        keepTheseCriteria = qryCms.IndexOf(SearchCriteria);
                    }

                    if (keepTheseCriteria > 0)
                    {
                        // String.Replace swaps every occurrence, so if the generated SQL names the
                        // view more than once, such as in a separate count query, each gets the
                        // same filter and the total matches the visible rows.
                        cmd.CommandText = qryCms.Replace(SearchCriteria, SearchCriteriaWithoutPrivate);
                    }


                    // Added whether or not the rewrite happened; if no marker was found, the
                    // parameter is sent but the command text does not refer to it.
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@requestingUserId", RequestInformation.UserId,
                        DbType.Int64, 8));

                    conn.Open();
                    using (DbDataReader dataReader = cmd.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // With returnAdminList true, each row opens further connections to
                            // fetch its admins while this reader is still open.
                            resultList.Add(GetTableDataFromReader(dataReader, returnAdminList));
                        }

                        // Set the paging properties
                        if (dataReader.NextResult())
                        {
                            // The second result set is read as one row whose first column is the
                            // total matching record count, independent of page size.
                            dataReader.Read();
                            criteria.PagingInfo.TotalRecords = EkFunctions.ReadDbWholeNumber(dataReader.GetInt32(0));
                        }
                    }
                }
            }
            return resultList;
        }

        /// <summary>
        /// Same pattern as the other GetList, over the user-to-group view, with no hidden-group
        /// rewrite, no admin lists and no license check. A user id or user name filter is required
        /// because the view repeats each group once per member; without one the same group would
        /// come back many times. CloseConnection makes disposing the reader close the connection
        /// too.
        /// </summary>
        public List<CommunityGroupData> GetList(Criteria<UserToCommunityProperty> criteria)
        {
            List<CommunityGroupData> resultList = new List<CommunityGroupData>();

            Dictionary<UserToCommunityProperty, string> columnMap = GetUserToGroupColumnMap();

            //This one returns a one to many so min 1 of these must be used. 
            if ((criteria.FindFieldFilter(UserToCommunityProperty.UserId) != null
                 || criteria.FindFieldFilter(UserToCommunityProperty.UserName) != null) == false)
            {
                // Thrown before any connection opens, as a plain Exception, since this method has
                // no catch to wrap it.
                throw new Exception(
                    "UserToCommunityGroupCriteria requires at least one filter for UserID or UserName to reduce duplicate results as this is a one to many relationship.");
            }

            if (criteria.PagingInfo.CurrentPage == 0)
            {
                criteria.PagingInfo.CurrentPage = 1;
            }

            using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    // spoof the command
                    criteria.PopulateCommand(cmd, columnMap, "cms_UserToCommunityGroupView");
                    conn.Open();
                    // Admin lists are never requested for this view: the reader passes false for
                    // every row.
                    using (DbDataReader dataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (dataReader.Read())
                        {
                            resultList.Add(GetTableDataFromReader(dataReader, false));
                        }

                        // Set the paging properties
                        if (dataReader.NextResult())
                        {
                            dataReader.Read();
                            // Same second-result-set convention as the other GetList: the first
                            // column of its only row is the total count.
                            criteria.PagingInfo.TotalRecords = EkFunctions.ReadDbWholeNumber(dataReader.GetInt32(0));
                        }
                    }
                }
            }
            return resultList;
        }

        #endregion

        #region Single Group Retrieval

        /// <summary>
        ///     Gets the details of a specific Group
        /// </summary>
        /// <param name="groupId">key to group to retrieve</param>
        /// <returns>Populated GroupData item</returns>
        public CommunityGroupData GetGroup(Int64 groupId)
        {
            // Null is the result both when the license is off and when no row comes back, so
            // callers must check for null before use.
            CommunityGroupData entityData = null;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return entityData;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_GET;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userId", this.RequestInformation.UserId, DbType.Int64, 8));

                        // Open the connection
                        conn.Open();

                        using (DbDataReader dataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // If the procedure returned several rows, each would be mapped and
                            // only the last kept. Admins are always loaded here, which opens
                            // further connections for each row read.
                            while (dataReader.Read())
                            {
                                entityData = GetGroupFromReader(dataReader, true);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException("Errors.Group_ErrorRetrievingGroup", e));
            }
            return entityData;
        }

        #endregion

        #region Multiple Group Retrieval

        /// <summary>
        ///     Gets a list of all of groups
        /// </summary>
        /// <returns>List of GroupData item</returns>
        public List<CommunityGroupData> GetAllGroups(ref CommunityGroupRequest request)
        {
            List<CommunityGroupData> entityData = new List<CommunityGroupData>();

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return entityData;
            }

            // SortOrder maps to "asc" only for Ascending; any other value gives "desc". The sort
            // column defaults to group_name, so a SortBy other than Name or CreatedDate sorts by
            // name. Example: CreatedDate with Descending sends sortorder "desc" and sortdirection
            // "date_created".
            string sortOrder = (request.SortOrder == EkEnumeration.SortOrder.Ascending) ? "asc" : "desc";
            string sortDirection = "group_name";

            switch (request.SortBy)
            {
                case EkEnumeration.CommunityGroupSortBy.Name:
                    sortDirection = "group_name";
                    break;
                case EkEnumeration.CommunityGroupSortBy.CreatedDate:
                    sortDirection = "date_created";
                    break;
            }
            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_GETALL;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupparentid", request.GroupParentId, DbType.Int64, 8));
                                    
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", this.RequestInformation.UserId, DbType.Int64, 8));
                        
                        // SearchText must not be null, since its Length sets the parameter size;
                        // an empty string is sent with size 0.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("searchtext", request.SearchText, DbType.String,
                            request.SearchText.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("sortorder", sortOrder, DbType.String,
                            sortOrder.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("sortdirection", sortDirection, DbType.String,
                            sortDirection.Length));
                        // Paging happens inside the procedure from page size and current page; the
                        // total it counts comes back through recordsaffected.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pagesize", request.PageSize, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageindex", request.CurrentPage, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("recordsaffected", 0, DbType.Int32, 4));

                        // Open the connection
                        conn.Open();

                        using (DbDataReader dataReader = cmd.ExecuteReader())
                        {
                            // Populate the collection with the data readed from the data reader
                            while (dataReader.Read())
                            {
                                // ReturnAdminList decides whether each row also loads the full
                                // admin list, at the cost of extra connections per row.
                                entityData.Add(GetGroupFromReader(dataReader, request.ReturnAdminList));
                            }
                        }
                        // Output parameter values are filled only once the data reader is closed,
                        // which is why this read follows the reader's using block. A DBNull value
                        // would fail the int cast and be reported through the catch.
                        request.RecordsAffected = (int) cmd.Parameters["recordsAffected"].Value;
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }
            return entityData;
        }

        /// <summary>
        ///     Gets a list of popular groups (ie shows all assigned groups of all users regardless of ownership)
        /// </summary>
        /// <returns>List of GroupData item</returns>
        public List<CommunityGroupData> GetPopularGroups(ref PageRequestData request)
        {
            List<CommunityGroupData> entityData = new List<CommunityGroupData>();

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return entityData;
            }

            // Reset before the query, so a failure leaves the caller's count at 0 rather than a
            // value from an earlier call.
            request.RecordsAffected = 0;

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_GETPOPULAR;

                        // Add the parameters to the command

                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pagesize", request.PageSize, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageindex", request.CurrentPage, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("recordsaffected", 0, DbType.Int32, 4));

                        // Open the connection
                        conn.Open();

                        using (DbDataReader dataReader = cmd.ExecuteReader())
                        {
                            // Populate the collection with the data readed from the data reader
                            while (dataReader.Read())
                            {
                                // The reader call uses the default returnAdmins of false, so each
                                // group's admin comes only from the row's own columns.
                                entityData.Add(GetGroupFromReader(dataReader));
                            }
                        }
                        // Read after the reader is closed, for the same reason as in GetAllGroups.
                        request.RecordsAffected = (int) cmd.Parameters["recordsaffected"].Value;
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }
            return entityData;
        }

        /// <summary>
        ///     Gets all group that has been assigned a given Id
        /// </summary>
        /// <param name="request">request object with the object id, type and status used to filter the group list</param>
        /// <returns></returns>
        public List<CommunityGroupData> GetAllAssignedGroup(ref CommunityGroupObjectRequest request)
        {
            List<CommunityGroupData> entityData = new List<CommunityGroupData>();

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return entityData;
            }

            // Reset first so that a failed call reports 0 records.
            request.RecordsAffected = 0;
            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_GETALL_ASSIGNED;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("id", request.ObjectId, DbType.Int64, 8));
                        // This procedure also receives the request's TaxonomyId; the unassigned
                        // variant does not. Both send the content language with no
                        // default-language fallback.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomy_id", request.TaxonomyId, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("type", request.ObjectType, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("status", request.ObjectStatus, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", m_objRI.ContentLanguage, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pagesize", request.PageSize, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageindex", request.CurrentPage, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("recordsaffected", 0, DbType.Int32, 4));

                        // Open the connection
                        conn.Open();

                        using (DbDataReader dataReader = cmd.ExecuteReader())
                        {
                            // Populate the collection with the data readed from the data reader
                            while (dataReader.Read())
                            {
                                // Admin lists are loaded for every assigned group, adding
                                // connections per row.
                                entityData.Add(GetGroupFromReader(dataReader, true));
                            }
                        }
                        request.RecordsAffected = (int) cmd.Parameters["recordsaffected"].Value;
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }
            return entityData;
        }

        /// <summary>
        ///     Gets all group that has not been assigned a given Id
        /// </summary>
        /// <param name="request">request object with the object id, type and status used to filter the group list</param>
        /// <returns></returns>
        public List<CommunityGroupData> GetAllUnassignedGroup(ref CommunityGroupObjectRequest request)
        {
            List<CommunityGroupData> entityData = new List<CommunityGroupData>();

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return entityData;
            }

            // Reset first so that a failed call reports 0 records.
            request.RecordsAffected = 0;
            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_GETALL_UNASSIGNED;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("id", request.ObjectId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("type", request.ObjectType, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("status", request.ObjectStatus, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", m_objRI.ContentLanguage,
                            DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pagesize", request.PageSize, DbType.Int32,
                            4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageindex", request.CurrentPage, DbType.Int32,
                            4));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("recordsaffected", 0, DbType.Int32, 4));

                        // Open the connection
                        conn.Open();

                        using (DbDataReader dataReader = cmd.ExecuteReader())
                        {
                            // Populate the collection with the data readed from the data reader
                            while (dataReader.Read())
                            {
                                // Default returnAdmins false: the admin is taken from the row
                                // only.
                                entityData.Add(GetGroupFromReader(dataReader));
                            }
                        }
                        request.RecordsAffected = (int) cmd.Parameters["recordsaffected"].Value;
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }
            return entityData;
        }

        /// <summary>
        ///     Gets all group directories.
        /// </summary>
        /// <returns>A Directory Group Array</returns>
        public List<CommunityGroupData> GetAllDirectoryGroup(ref DirectoryRequest request)
        {
            int languageID = 0;
            List<CommunityGroupData> entityData = new List<CommunityGroupData>();

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return entityData;
            }

            request.RecordsAffected = 0;
            try
            {
                // Language falls through three sources: the request's DirectoryLanguage if
                // positive, then the content language if positive, then the site default. Example:
                // DirectoryLanguage 0 with ContentLanguage 2 sends 2; DirectoryLanguage 4 sends 4
                // whatever the others hold.
                if (request.DirectoryLanguage > 0)
                {
                    languageID = request.DirectoryLanguage;
                }
                else if (m_objRI.ContentLanguage > 0)
                {
                    languageID = m_objRI.ContentLanguage;
                }
                else
                {
                    languageID = m_objRI.DefaultContentLanguage;
                }

                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_GETALL_BYDIRECTORY;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirid", request.DirectoryId, DbType.Int64, 8));
                        // DirectoryPath must not be null, since its Length sets the parameter
                        // size.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirpath", request.DirectoryPath,
                            DbType.String,
                            request.DirectoryPath.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", languageID, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("depth", request.Depth, DbType.Int32, 4));
                        // The user id comes from the request object, not from the current request
                        // information, so the caller decides which user id the procedure receives.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", request.UserId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pagesize", request.PageSize, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageindex", request.CurrentPage, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("recordsaffected", 0, DbType.Int32, 4));

                        // Open the connection
                        conn.Open();

                        using (DbDataReader dataReader = cmd.ExecuteReader())
                        {
                            // Populate the collection with the data readed from the data reader
                            while (dataReader.Read())
                            {
                                entityData.Add(GetGroupFromReader(dataReader));
                            }
                        }
                        request.RecordsAffected = (int) cmd.Parameters["recordsaffected"].Value;
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }
            return entityData;
        }

        /// <summary>
        ///     Gets all assigned or unassigned user/s not null of a given group
        /// </summary>
        /// <param name="request">request object</param>
        /// <returns>List of UserData item</returns>
        public List<DirectoryUserData> GetAllGroupUsers(ref CommunityGroupObjectRequest request)
        {
            // Users are mapped by GetUserFromReader, so every row must have non-null latitude and
            // longitude. RecordsAffected is reset before the query, so a failure leaves it at 0.
            List<DirectoryUserData> entityData = new List<DirectoryUserData>();

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return entityData;
            }

            request.RecordsAffected = 0;
            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_GETALL_USERS;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", request.GroupId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("status", request.ObjectStatus, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", m_objRI.ContentLanguage,
                            DbType.Int32, 4));
                        // SearchText must not be null here either; its Length sets the size.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("searchtext", request.SearchText, DbType.String,
                            request.SearchText.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pagesize", request.PageSize, DbType.Int32,
                            4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageindex", request.CurrentPage, DbType.Int32,
                            4));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("recordsaffected", 0, DbType.Int32, 4));

                        // Open the connection
                        conn.Open();

                        using (DbDataReader dataReader = cmd.ExecuteReader())
                        {
                            // Populate the collection with the data readed from the data reader
                            while (dataReader.Read())
                            {
                                entityData.Add(GetUserFromReader(dataReader));
                            }
                        }
                        request.RecordsAffected = (int) cmd.Parameters["recordsaffected"].Value;
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }

            return entityData;
        }

        /// <summary>
        ///     Gets all user/s not in a given group
        /// </summary>
        /// <param name="request">request object</param>
        /// <returns>List of UserData item</returns>
        public List<DirectoryUserData> GetAllNonGroupUsers(ref CommunityGroupObjectRequest request)
        {
            // Unlike the other paged methods here, RecordsAffected is not reset first, so if the
            // call fails the caller keeps whatever value it already held.
            List<DirectoryUserData> entityData = new List<DirectoryUserData>();

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return entityData;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_GETALL_NONUSERS;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", request.GroupId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("status", request.ObjectStatus, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", m_objRI.ContentLanguage,
                            DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pagesize", request.PageSize, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageindex", request.CurrentPage, DbType.Int32,
                            4));
                        // SortOrder, SortDirection and SearchField are sent with a fixed size of
                        // 30 rather than their own length.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("sortorder", request.SortOrder, DbType.String, 30));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("sortdirection", request.SortDirection, DbType.String,
                            30));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("searchtext", request.SearchText, DbType.String,
                            request.SearchText.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("searchfield", request.SearchField, DbType.String, 30));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("recordsaffected", 0, DbType.Int32, 4));

                        // Open the connection
                        conn.Open();

                        using (DbDataReader dataReader = cmd.ExecuteReader())
                        {
                            // Populate the collection with the data readed from the data reader
                            while (dataReader.Read())
                            {
                                entityData.Add(GetUserFromReader(dataReader));
                            }
                        }
                        // Read once the reader has closed, when output values are filled.
                        request.RecordsAffected = (int) cmd.Parameters["recordsaffected"].Value;
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }

            return entityData;
        }
        /// <summary>
        /// Gets the group admin user.
        /// </summary>
        /// <param name="groupId">The group id.</param>
        /// <returns></returns>
        public DirectoryUserData GetGroupAdmin(Int64 groupId)
        {
            // Only the first row is read and any further rows are ignored. Null comes back when
            // the license is off or when the procedure returns no row.
            DirectoryUserData entityData = null;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return entityData;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUPADMIN_GET;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8));

                        // Open the connection
                        conn.Open();
                        using (DbDataReader dataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // Read the first and only record
                            if(dataReader.Read())
                            {
                                entityData = GetUserFromReader(dataReader);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException("Errors.Group_ErrorRetrievingGroup", e));
            }

            return entityData;
        }
        #endregion

        #region Utility Method

        /// <summary>
        /// Returns whether a user is a member of the given community group.
        /// </summary>
        /// <param name="groupId">key to group</param>
        /// <param name="userId">key to user</param>
        /// <returns>Returns True if User is a particular community group member, otherwise returns False</returns>
        public bool IsGroupUser(Int64 groupId, Int64 userId)
        {
            // The answer comes from a bit output parameter. The direct cast to bool needs the
            // procedure to set it; a DBNull value fails the cast and is reported through the catch
            // as a retrieval error.
            bool retVal = false;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return false;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_ISUSER;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", userId, DbType.Int64, 8));
                        // Output parameter starts at 0 and is overwritten by the procedure.
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("retval", 0, DbType.Boolean, 1));

                        // Open the connection
                        conn.Open();

                        // Execute the command
                        cmd.ExecuteNonQuery();

                        retVal = (bool)cmd.Parameters["retval"].Value;
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }

            return retVal;
        }

        /// <summary>
        /// Returns whether a user is an admin of the given community group.
        /// </summary>
        /// <param name="groupId">key to group</param>
        /// <param name="userId">key to user</param>
        /// <returns>Returns True if User is a particular community group admin, otherwise returns False</returns>
        public bool IsGroupAdmin(Int64 groupId, Int64 userId)
        {
            // Same shape as IsGroupUser: a bit output parameter cast to bool, and false on an
            // unlicensed site.
            bool retVal = false;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return retVal;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_ISADMIN;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", userId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("retval", 0, DbType.Boolean, 1));

                        // Open the connection
                        conn.Open();

                        // Execute the command
                        cmd.ExecuteNonQuery();

                        retVal = (bool)cmd.Parameters["retval"].Value;
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }

            return retVal;
        }

        /// <summary>
        /// Gets whether a user is has view access to the given community group.
        /// </summary>
        /// <param name="groupId">key to group</param>
        /// <param name="userId">Return True if user (or anonymous if =0) has view access, otherwise returns False</param>
        /// <returns>Returns True/False</returns>
        public bool CanViewGroup(Int64 groupId, Int64 userId)
        {
            // Runs the same database function the GetList filter uses for hidden groups, through a
            // one-line SELECT rather than a stored procedure. There is no catch here, so database
            // errors reach the caller unwrapped.
            bool retVal = false;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return retVal;
            }

            using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {

                    cmd.CommandText = "Select dbo.cms_CanViewCommunityGroup(@communityGroupId, @viewerId)";
                    cmd.CommandType = CommandType.Text;
                    // Add the parameters to the command
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("communityGroupId", groupId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("viewerId", userId, DbType.Int64, 8));

                    // Open the connection
                    conn.Open();

                    // ExecuteScalar returns the function's single value; the direct cast needs it
                    // to be a non-null bit, and anything else throws InvalidCastException to the
                    // caller.
                    retVal = (bool)cmd.ExecuteScalar();
                }
            }

            return retVal;
        }

        /// <summary>
        ///     Returns whether a user is currently a member of the community group and its group status.
        /// </summary>
        /// <param name="groupId"></param>
        /// <param name="userId">key to user</param>
        /// <returns>Returns the member status of the user in the community group</returns>
        public EkEnumeration.GroupMemberStatus GetGroupMemberStatus(Int64 groupId, Int64 userId)
        {
            // The status stays None on an unlicensed site and whenever the output comes back null
            // or DBNull.
            EkEnumeration.GroupMemberStatus retVal = EkEnumeration.GroupMemberStatus.None;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return retVal;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_MEMBERSTATUS;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", userId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("retval", 0, DbType.Int32, 4));

                        // Open the connection
                        conn.Open();

                        // Execute the command
                        cmd.ExecuteNonQuery();
                        // Both null and DBNull are checked, because an output parameter the
                        // procedure leaves unset comes back as DBNull. Otherwise the integer is
                        // turned into the enum with Enum.ToObject, which also accepts numbers with
                        // no named member, so an unknown code passes through as an unnamed enum
                        // value.
                        if (null != cmd.Parameters["retval"].Value)
                        {
                            if ((cmd.Parameters["retval"].Value != System.DBNull.Value))
                            {
                                retVal =
                                    (EkEnumeration.GroupMemberStatus) Enum.ToObject(typeof (EkEnumeration.GroupMemberStatus),
                                        cmd.Parameters["retval"].Value);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }

            return retVal;
        }

        /// <summary>
        ///     Returns the folder Id used by a given community group
        /// </summary>
        /// <param name="groupId">Id of community group</param>
        /// <returns>Returns the folder Id</returns>
        public Int64 GetFolderIdForCommunityGroup(Int64 groupId)
        {
            Int64 folderId = 0;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return folderId;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_FOLDERIDBYGROUP;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("id", groupId, DbType.Int64, 8));
                        // The type value is fixed at 2 for every call; only the group id varies.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("type", 2, DbType.Int32, 4));
                        

                        // Open the connection
                        conn.Open();
                        // A null scalar converts to 0, so 0 is returned both when no folder is
                        // found and on an unlicensed site.
                        folderId = Convert.ToInt64(cmd.ExecuteScalar());
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }

            return folderId;
        }

        public Int64 GetCommunityGroupBlog(Int64 groupId)
        {
            Int64 blogId = 0;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return blogId;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_GETBLOGID;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8));

                        // Open the connection
                        conn.Open();

                        // A null scalar becomes 0, so 0 means either no blog found or an
                        // unlicensed site.
                        blogId = Convert.ToInt64(cmd.ExecuteScalar());
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }

            return blogId;
        }

        public Int64 GetCommunityGroupBoard(Int64 groupId)
        {
            Int64 boardId = 0;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return boardId;
            }

            try
            {
                // Unlike the other methods, the connection and command come from inherited
                // helpers, and the command is also stored in the inherited Command member, which
                // is then used for the parameter and the execution. Disposing at the end of the
                // using covers the same object Command refers to.
                using (DbConnection conn = this.GetInitializedDBConnection())
                using (DbCommand cmd = Command = this.GetInitializedDBCommand(conn, PROC_GROUP_GETBOARDID))
                {
                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8));
                    conn.Open();
                    // A null scalar converts to 0, so 0 means either no board or an unlicensed
                    // site.
                    boardId = Convert.ToInt64(Command.ExecuteScalar());
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }

            return boardId;
        }

        #endregion

        #endregion Select


        public DirectoryAdvancedGroupData LoadDirectory(ref DirectoryGroupRequest request)
        {
            // An empty DirectoryAdvancedGroupData is returned instead of null when the license is
            // off or when the first result set has no row.
            DirectoryAdvancedGroupData entityData = new DirectoryAdvancedGroupData();
            List<CommunityGroupData> tmpList = new List<CommunityGroupData>();
            List<DirectoryAdvancedGroupData> tmpDirList = new List<DirectoryAdvancedGroupData>();

            var languageID = request.DirectoryLanguage;
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return entityData;
            }

            // The language sent is the content language when positive, otherwise the site default.
            if (m_objRI.ContentLanguage > 0)
            {
                languageID = m_objRI.ContentLanguage;
            }
            else
            {
                languageID = m_objRI.DefaultContentLanguage;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // Set the command type to Stored Procedure
                        cmd.CommandType = CommandType.StoredProcedure;

                        // Set the command text to the stored procedure name
                        cmd.CommandText = PROC_GROUP_LOAD_DIRECTORY;

                        // Add the parameters to the command
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirid", request.DirectoryId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", languageID, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", m_objRI.UserId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pagesize", request.PageSize, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageindex", request.CurrentPage, DbType.Int32, 4));
                        // SearchText must not be null, since its Length sets the parameter size.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("searchtext", request.SearchText, DbType.String,
                            request.SearchText.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("recordsaffected", 0, DbType.Int32, 4));

                        // Open the connection
                        conn.Open();

                        using (DbDataReader dataReader = cmd.ExecuteReader())
                        {
                            // Three result sets come in a fixed order: the directory row, its
                            // subdirectories, then its groups. NextResult must be called between
                            // them, so the reader moves to the group set before GetItems is
                            // checked, even when those rows are skipped.
                            if (dataReader.Read())
                            {
                                entityData = GetDirectoryFromReader(dataReader);

                                // Populate the array with data from the next result from the data reader
                                dataReader.NextResult();
                                while (dataReader.Read())
                                {
                                    tmpDirList.Add(GetDirectoryFromReader(dataReader));
                                }
                                // Set to an array even when the subdirectory set is empty, so a
                                // found directory gets an empty array rather than null.
                                entityData.SubDirectory = tmpDirList.ToArray();

                                // Populate the collection with the groups associated to the taxonomy node
                                dataReader.NextResult();
                                // When GetItems is false the group rows are not read and
                                // DirectoryItems keeps its default value.
                                if (request.GetItems)
                                {
                                    while (dataReader.Read())
                                    {
                                        tmpList.Add(GetGroupFromReader(dataReader));
                                    }
                                    entityData.DirectoryItems = tmpList.ToArray();
                                }
                            }
                        }
                        // Read after the reader has closed, when the output value is filled.
                        request.RecordsAffected = (int) cmd.Parameters["recordsaffected"].Value;
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }

            //return directory array
            return entityData;
        }

        #region getCommunityGroupFolderId

        /// <summary>
        /// Returns the id of the named folder under a community group. The name is sent with a
        /// fixed size of 200, and a null scalar becomes 0, the same value an unlicensed site gets.
        /// </summary>
        public long GetCommunityGroupFolderId(long communityGroupId, string folderName)
        {
            long folderId = 0;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return folderId;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandText = PROC_GROUP_GETFOLDERID;
                        cmd.Parameters.Add(
                            SqlDbParameter.SqlInParameter("@communityGroupId", communityGroupId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@folderName", folderName, DbType.String, 200));

                        conn.Open();
                        folderId = Convert.ToInt64(cmd.ExecuteScalar());
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }

            return folderId;
        }

        #endregion
        #region getCommunityTaxonomyId

        /// <summary>
        /// Returns the taxonomy id of a community group; a null scalar and an unlicensed site both
        /// give 0.
        /// </summary>
        public long GetCommunityGroupTaxonomyId(long communityGroupId)
        {
            long taxonomyId = 0;

            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.CommunityGroups))
            {
                return taxonomyId;
            }

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = PROC_GROUP_GETTAXONOMYID;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(
                            SqlDbParameter.SqlInParameter("communityGroupId", communityGroupId, DbType.Int64, 8));
                        conn.Open();
                        taxonomyId = Convert.ToInt64(cmd.ExecuteScalar());
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(new ApplicationException(Errors.Group_ErrorRetrieving, e));
            }

            return taxonomyId;
        }

        #endregion
        #endregion Public Methods

        #region Private Methods

        /// <summary>
        ///     Populates a CommunityGroupData object with values from a DataReader
        /// </summary>
        /// <param name="reader">a DataReader object that is open and on the row to be retrieved</param>
        /// <param name="returnAdmins">Whether to return all group admins or just one</param>
        /// <returns>a CommunityGroupData</returns>
        private CommunityGroupData GetGroupFromReader(DbDataReader reader, bool returnAdmins = false)
        {
            // Builds one group from the current row. The reader must already be on a row, since
            // this method never calls Read. Columns read without a HasColumn check must exist in
            // every result set passed in, while group_hidden and the email columns are optional
            // and default to false or an empty string.
            CommunityGroupData entityData = new CommunityGroupData();

            entityData.Id = Convert.ToInt64(reader["group_id"]);
            entityData.Name = EkFunctions.ReadDbString(reader["group_name"]);
            entityData.Level = Convert.ToInt32(reader["group_level"]);
            entityData.Path = EkFunctions.ReadDbString(reader["group_path"]);
            entityData.ParentId = Convert.ToInt64(reader["group_parent_id"]);
            // membercount is read with a fallback of 0, so a null count does not fail, unlike the
            // integer columns converted directly.
            entityData.TotalMember = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(reader["membercount"], 0);
            entityData.HasSubGroup = Convert.ToBoolean(reader["haschildren"]);
            entityData.CreatedDate = Convert.ToDateTime(reader["date_created"]);
            entityData.CreatedUser = Convert.ToInt64(reader["created_user"]);
            entityData.Location = EkFunctions.ReadDbString(reader["group_location"]);
            entityData.Enroll = Convert.ToBoolean(reader["group_enroll"]);

            // Hidden is set only when the column exists; otherwise it keeps the value
            // CommunityGroupData starts with.
            if (HasColumn(reader, "group_hidden"))
            {
                entityData.Hidden = Convert.ToBoolean(reader["group_hidden"]);
            }
            entityData.ShortDescription = EkFunctions.ReadDbString(reader["short_description"]);
            entityData.LongDescription = EkFunctions.ReadDbString(reader["long_description"]);
            entityData.Image = EkFunctions.ReadDbString(reader["group_image"]);

            // With returnAdmins, the first admin in the usergroup list becomes the primary Admin.
            // The view's own admin columns are used when that list is empty, and for the username
            // and avatar when the view's admin is that first admin. This costs one extra lookup, on
            // a new connection, for every row read.
            if (returnAdmins)
            {
                List<UserData> adminList = GetAllCommunityGroupAdmins(entityData.Id);
                
                if (adminList.Count > 0)
                {
                    // Example: adminList[0].Id 7 with row admin_id 7 takes Username and Avatar
                    // from the row; row admin_id 9 leaves them as adminList[0]'s values, which
                    // GetAllCommunityGroupAdmins does not fill. Id, first name, last name and
                    // display name come from adminList[0] in both cases.
                    bool rowIsAdmin = Convert.ToInt64(reader["admin_id"]) == adminList[0].Id;
                    entityData.Admin.Id = adminList[0].Id;
                    entityData.Admin.Username = rowIsAdmin ? EkFunctions.ReadDbString(reader["user_name"]) : adminList[0].Username;
                    entityData.Admin.FirstName = adminList[0].FirstName;
                    entityData.Admin.LastName = adminList[0].LastName;
                    entityData.Admin.Avatar = rowIsAdmin ? EkFunctions.ReadDbString(reader["avatar"]) : adminList[0].Avatar;
                    // DisplayUserName is always the first and last name joined by one space, so
                    // two empty names give a single space.
                    entityData.Admin.DisplayUserName = entityData.Admin.FirstName + " " + entityData.Admin.LastName;
                    entityData.Admin.DisplayName = adminList[0].DisplayName;
                }
                else
                {
                    entityData.Admin.Id = Convert.ToInt64(reader["admin_id"]);
                    entityData.Admin.Username = EkFunctions.ReadDbString(reader["user_name"]);
                    entityData.Admin.FirstName = EkFunctions.ReadDbString(reader["first_name"]);
                    entityData.Admin.LastName = EkFunctions.ReadDbString(reader["last_name"]);
                    entityData.Admin.Avatar = EkFunctions.ReadDbString(reader["avatar"]);
                    entityData.Admin.DisplayUserName = entityData.Admin.FirstName + " " + entityData.Admin.LastName;
                    entityData.Admin.DisplayName = EkFunctions.ReadDbString(reader["display_name"]);
                }

                // Admins holds the full list, including the user copied into Admin; an empty list
                // here means the admin usergroup had no users.
                entityData.Admins = adminList;
            }
            else
            {
                entityData.Admin.Id = Convert.ToInt64(reader["admin_id"]);
                entityData.Admin.Username = EkFunctions.ReadDbString(reader["user_name"]);
                entityData.Admin.FirstName = EkFunctions.ReadDbString(reader["first_name"]);
                entityData.Admin.LastName = EkFunctions.ReadDbString(reader["last_name"]);
                entityData.Admin.Avatar = EkFunctions.ReadDbString(reader["avatar"]);
                entityData.Admin.DisplayUserName = entityData.Admin.FirstName + " " + entityData.Admin.LastName;
                entityData.Admin.DisplayName = EkFunctions.ReadDbString(reader["display_name"]);
                // Without returnAdmins the list is empty rather than null, so callers can iterate
                // it without a null check.
                entityData.Admins = new List<UserData>();
            }
            
            entityData.EnableDistributeToSite = Convert.ToBoolean(reader["enable_distribute"]);
            entityData.EnableCalendar = Convert.ToBoolean(reader["enable_calendar"]);
            entityData.EnableTodoList = Convert.ToBoolean(reader["enable_todolist"]);
            entityData.EnableDiscussionBoard = Convert.ToBoolean(reader["enable_discussion_board"]);
            entityData.AllowMembersToManageFolders = Convert.ToBoolean(reader["enable_members_manage_folders"]);
            entityData.Tags = EkFunctions.ReadDbString(reader["tags"]);

            // Email columns are optional per result set; a missing column gives an empty string,
            // and a missing flag further down gives false.
            if (HasColumn(reader, "email_address"))
            {
                entityData.EmailAddress = EkFunctions.ReadDbString(reader["email_address"]);
            }
            else
            {
                entityData.EmailAddress = string.Empty;
            }

            if (HasColumn(reader, "email_account"))
            {
                entityData.EmailAccountName = EkFunctions.ReadDbString(reader["email_account"]);
            }
            else
            {
                entityData.EmailAccountName = string.Empty;
            }

            if (HasColumn(reader, "email_account_password"))
            {
                entityData.EmailPassword = EkFunctions.ReadDbString(reader["email_account_password"]);
            }
            else
            {
                entityData.EmailPassword = string.Empty;
            }

            if (HasColumn(reader, "email_enabled"))
            {
                entityData.EnableGroupEmail = Convert.ToBoolean(reader["email_enabled"]);
            }
            else
            {
                entityData.EnableGroupEmail = false;
            }

            if (HasColumn(reader, "send_documents_enabled"))
            {
                entityData.EnableDocumentsInNotifications = Convert.ToBoolean(reader["send_documents_enabled"]);
            }
            else
            {
                entityData.EnableDocumentsInNotifications = false;
            }
            
            // A blank DisplayName falls back to DisplayUserName, which was always set above; Ann
            // Lee with no display name becomes "Ann Lee".
            if (string.IsNullOrEmpty(entityData.Admin.DisplayName))
            {
                entityData.Admin.DisplayName = entityData.Admin.DisplayUserName;
            }
            
            return entityData;
        }

        /// <summary>
        /// Case-insensitive linear scan of the column names. It runs several times per row, each
        /// time over every column, and ToLower uses the current culture on both sides of the
        /// comparison.
        /// </summary>
        private bool HasColumn(DbDataReader reader, string columnName)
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
        /// Gets a directory user from reader.
        /// </summary>
        /// <param name="reader">The db data.</param>
        /// <returns></returns>
        private DirectoryUserData GetUserFromReader(DbDataReader reader)
        {
            DirectoryUserData entityData = new DirectoryUserData();
            entityData.Id = EkFunctions.ReadDbLongNumber(reader["user_id"], 0);
            entityData.FirstName = EkFunctions.ReadDbString(reader["first_name"]);
            entityData.LastName = EkFunctions.ReadDbString(reader["last_name"]);
            entityData.Username = EkFunctions.ReadDbString(reader["user_name"]);
            entityData.Email = EkFunctions.ReadDbString(reader["email_address1"]);
            entityData.Avatar = EkFunctions.ReadDbString(reader["avatar"]);
            entityData.DisplayName = EkFunctions.ReadDbString(reader["display_name"]);
            entityData.Address = EkFunctions.ReadDbString(reader["address"]);
            entityData.Latitude = Convert.ToDouble(reader["latitude"]);
            entityData.Longitude = Convert.ToDouble(reader["longitude"]);

            // A blank display name becomes first and last name joined by a space; both empty gives
            // a single space.
            if (string.IsNullOrEmpty(entityData.DisplayName))
            {
                entityData.DisplayName = entityData.FirstName + " " + entityData.LastName;
            }


            return entityData;
        }

        /// <summary>
        ///     Gets a directory from reader
        /// </summary>
        /// <param name="reader">Datareader</param>
        /// <returns>Populated DirectoryData Item</returns>
        private DirectoryAdvancedGroupData GetDirectoryFromReader(DbDataReader reader)
        {
            DirectoryAdvancedGroupData returnObject = new DirectoryAdvancedGroupData();
            // Every column read in this method must exist in both the directory and subdirectory
            // result sets of LoadDirectory, since both are mapped here.
            returnObject.DirectoryId = Convert.ToInt64(reader["taxonomy_id"]);
            returnObject.DirectoryName = EkFunctions.ReadDbString(reader["taxonomy_name"]);
            returnObject.DirectoryLanguage = Convert.ToInt32(reader["taxonomy_language_id"]);
            returnObject.DirectoryDescription = EkFunctions.ReadDbString(reader["taxonomy_description"]);
            returnObject.DirectoryLevel = Convert.ToInt32(reader["taxonomy_level"]);
            returnObject.DirectoryPath = EkFunctions.ReadDbString(reader["taxonomy_path"]);
            returnObject.DirectoryParentId = Convert.ToInt64(reader["taxonomy_parent_id"]);
            if (reader["taxonomy_id_path"] != null)
            {
                returnObject.DirectoryIDPath = EkFunctions.ReadDbString(reader["taxonomy_id_path"]);
            }
            else
            {
                returnObject.DirectoryIDPath = "";
            }
            returnObject.ItemCount = Convert.ToInt32(reader["itemcount"]);
            returnObject.HasSubDirectory = Convert.ToBoolean(reader["haschildren"]);
            // inherit_template is read as a whole number defaulting to 0 and then made a bool, so
            // any nonzero value means true and null means false.
            returnObject.InheritTemplate = Convert.ToBoolean(Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(reader["inherit_template"], 0));
            // Template id and source fall back to 0 when null; the template file name goes through
            // the string reader.
            returnObject.InheritTemplateFrom = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(reader["inherit_template_from"], 0);
            returnObject.TemplateId = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(reader["template_id"], 0);
            returnObject.TemplateName = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader["template_filename"]);
            returnObject.DirectoryCreatedDate = Convert.ToDateTime(reader["taxonomy_date_created"]);
            return returnObject;
        }
        
        private Dictionary<CommunityGroupProperty, string> GetColumnMap()
        {
            // Maps each criteria property to its column in cms_CommunityGroupListView; GetList
            // hands this map to PopulateCommand together with that view name. A column renamed in
            // the view must be renamed here too, and a property missing from the map has no column
            // to give PopulateCommand.
            return new Dictionary<CommunityGroupProperty, string>
            {
                {CommunityGroupProperty.Id, "group_id"},
                {CommunityGroupProperty.Name, "group_name"},
                {CommunityGroupProperty.Path, "group_path"},
                {CommunityGroupProperty.ParentId, "group_parent_id"},
                {CommunityGroupProperty.Level, "group_level"},
                {CommunityGroupProperty.Location, "group_location"},
                {CommunityGroupProperty.IsOpenEnrollment, "group_enroll"},
                {CommunityGroupProperty.Image, "group_image"},
                {CommunityGroupProperty.ShortDescription, "short_description"},
                {CommunityGroupProperty.LongDescription, "long_description"},
                {CommunityGroupProperty.CreatedUserId, "created_user"},
                {CommunityGroupProperty.AdminId, "admin_id"},
                {CommunityGroupProperty.EnableDistributeToSite, "enable_distribute"},
                {CommunityGroupProperty.EnableCalendar, "enable_calendar"},
                {CommunityGroupProperty.EnableTodoList, "enable_todolist"},
                {CommunityGroupProperty.EnableDiscussionBoard, "enable_discussion_board"},
                {CommunityGroupProperty.AllowMembersToManageFolders, "enable_members_manage_folders"},
                {CommunityGroupProperty.DateCreated, "date_created"},
                {CommunityGroupProperty.EnableGroupEmail, "email_enabled"},
                {CommunityGroupProperty.EnableDocumentsInNotifications, "send_documents_enabled"},
                {CommunityGroupProperty.EmailAddress, "email_address"},
                {CommunityGroupProperty.EmailAccountName, "email_account"},
                {CommunityGroupProperty.EmailPassword, "email_account_password"},
                {CommunityGroupProperty.MemberCount, "membercount"},              
                {CommunityGroupProperty.Hidden, "group_hidden"}
            };
        }

        private Dictionary<UserToCommunityProperty, string> GetUserToGroupColumnMap()
        {
            // Same columns as GetColumnMap plus UserId and UserName, the two filters GetList
            // insists on for cms_UserToCommunityGroupView.
            return new Dictionary<UserToCommunityProperty, string>
            {
                {UserToCommunityProperty.Id, "group_id"},
                {UserToCommunityProperty.Name, "group_name"},
                {UserToCommunityProperty.Path, "group_path"},
                {UserToCommunityProperty.ParentId, "group_parent_id"},
                {UserToCommunityProperty.Level, "group_level"},
                {UserToCommunityProperty.Location, "group_location"},
                {UserToCommunityProperty.IsOpenEnrollment, "group_enroll"},
                {UserToCommunityProperty.Image, "group_image"},
                {UserToCommunityProperty.ShortDescription, "short_description"},
                {UserToCommunityProperty.LongDescription, "long_description"},
                {UserToCommunityProperty.CreatedUserId, "created_user"},
                {UserToCommunityProperty.AdminId, "admin_id"},
                {UserToCommunityProperty.EnableDistributeToSite, "enable_distribute"},
                {UserToCommunityProperty.EnableCalendar, "enable_calendar"},
                {UserToCommunityProperty.EnableTodoList, "enable_todolist"},
                {UserToCommunityProperty.EnableDiscussionBoard, "enable_discussion_board"},
                {UserToCommunityProperty.AllowMembersToManageFolders, "enable_members_manage_folders"},
                {UserToCommunityProperty.DateCreated, "date_created"},
                {UserToCommunityProperty.EnableGroupEmail, "email_enabled"},
                {UserToCommunityProperty.EnableDocumentsInNotifications, "send_documents_enabled"},
                {UserToCommunityProperty.EmailAddress, "email_address"},
                {UserToCommunityProperty.EmailAccountName, "email_account"},
                {UserToCommunityProperty.EmailPassword, "email_account_password"},
                {UserToCommunityProperty.MemberCount, "membercount"},
                {UserToCommunityProperty.Hidden, "group_hidden"},
                {UserToCommunityProperty.UserId, "UserId"},
                {UserToCommunityProperty.UserName, "UserName"}
            };
        }

        private CommunityGroupData GetTableDataFromReader(DbDataReader reader, bool returnAdminList)
        {
            // Maps a list-view row. Unlike GetGroupFromReader it reads only the admin's id, not
            // name or avatar, and skips haschildren and tags; the view's hidden and email columns
            // are optional here too.
            CommunityGroupData entityData = new CommunityGroupData();

            entityData.Id = Convert.ToInt64(reader["group_id"]);
            entityData.Name = EkFunctions.ReadDbString(reader["group_name"]);

            entityData.Path = EkFunctions.ReadDbString(reader["group_path"]);
            entityData.ParentId = Convert.ToInt64(reader["group_parent_id"]);
            entityData.Level = Convert.ToInt32(reader["group_level"]);
            entityData.Location = EkFunctions.ReadDbString(reader["group_location"]);
            entityData.Enroll = Convert.ToBoolean(reader["group_enroll"]);
            entityData.Image = EkFunctions.ReadDbString(reader["group_image"]);
            entityData.ShortDescription = EkFunctions.ReadDbString(reader["short_description"]);
            entityData.LongDescription = EkFunctions.ReadDbString(reader["long_description"]);
            entityData.CreatedUser = Convert.ToInt64(reader["created_user"]);
            entityData.Admin.Id = Convert.ToInt64(reader["admin_id"]);
            entityData.EnableDistributeToSite = Convert.ToBoolean(reader["enable_distribute"]);
            entityData.EnableCalendar = Convert.ToBoolean(reader["enable_calendar"]);
            entityData.EnableTodoList = Convert.ToBoolean(reader["enable_todolist"]);
            entityData.EnableDiscussionBoard = Convert.ToBoolean(reader["enable_discussion_board"]);
            entityData.AllowMembersToManageFolders = Convert.ToBoolean(reader["enable_members_manage_folders"]);

            // date_created goes through ReadDbDate and membercount through ReadIntegerValue with a
            // default of 0, instead of the direct conversions GetGroupFromReader uses.
            entityData.CreatedDate = EkFunctions.ReadDbDate(reader["date_created"]);
            entityData.CreatedUser = Convert.ToInt64(reader["created_user"]);
            entityData.TotalMember = Jallavik.Cms.Common.EkFunctions.ReadIntegerValue(reader["membercount"], 0);

            if (HasColumn(reader, "group_hidden"))
            {
                entityData.Hidden = Convert.ToBoolean(reader["group_hidden"]);
            }

            
            // Admins is replaced only when requested; otherwise it keeps the CommunityGroupData
            // default. Each request opens new connections for this row while the list reader stays
            // open.
            if (returnAdminList)
            {
                entityData.Admins = this.GetAllCommunityGroupAdmins(entityData.Id);
            }

            // Missing email columns give an empty string and missing email flags give false,
            // matching GetGroupFromReader.
            if (this.HasColumn(reader, "email_address"))
            {
                entityData.EmailAddress = EkFunctions.ReadDbString(reader["email_address"]);
            }
            else
            {
                entityData.EmailAddress = string.Empty;
            }

            if (this.HasColumn(reader, "email_account"))
            {
                entityData.EmailAccountName = EkFunctions.ReadDbString(reader["email_account"]);
            }
            else
            {
                entityData.EmailAccountName = string.Empty;
            }

            if (this.HasColumn(reader, "email_account_password"))
            {
                entityData.EmailPassword = EkFunctions.ReadDbString(reader["email_account_password"]);
            }
            else
            {
                entityData.EmailPassword = string.Empty;
            }

            if (this.HasColumn(reader, "email_enabled"))
            {
                entityData.EnableGroupEmail = Convert.ToBoolean(reader["email_enabled"]);
            }
            else
            {
                entityData.EnableGroupEmail = false;
            }

            if (this.HasColumn(reader, "send_documents_enabled"))
            {
                entityData.EnableDocumentsInNotifications = Convert.ToBoolean(reader["send_documents_enabled"]);
            }
            else
            {
                entityData.EnableDocumentsInNotifications = false;
            }

            return entityData;
        }

        #endregion Private Methods
    }

    #endregion GroupDal
}
