/*
 * Loads users for a request from the user list view, optionally with their custom properties, and
 * reads the current user's login identity. GetItem builds a criteria for one id and defers to
 * GetList. GetList adds default and visibility filters, has the criteria prepare the command from
 * a column map, maps each row and reads the paging total from a second result set. If custom
 * properties were requested, it then reuses the same command once per returned user to fetch them.
 * GetUserLoginIdentity runs its own query and logs failures instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using Jallavik.Cms.Common;
using Microsoft.VisualBasic;
using System.Data.SqlClient;
using Jallavik.Cms.User;

namespace Jallavik.Cms.BusinessObjects.User
{
    class UserDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        /// <summary>
        /// Cast to UserProperty in GetColumnMap so that the column map gains an entry for the
        /// authentication_token column.
        /// </summary>
        internal const int UserAuthenticationTokenProperty = 100;
        /// <summary>
        /// Source name handed to the criteria for every GetList query.
        /// </summary>
        private const string View_UserListView = "cms_UserListView";

        /// <summary>
        /// Private, so instances must come with request information, which supplies the connection
        /// string, the caller's user id, the time zone and the default language used below.
        /// </summary>
        private UserDal() : base(null) { }
        public UserDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Returns the first user GetList finds for the id, or null when there is none;
        /// includeCustomProperties makes GetList also load that user's custom properties.
        /// </summary>
        public Jallavik.Cms.UserData GetItem(long id, bool includeCustomProperties, bool IncludeNonVerifiedUsers)
        {
            List<Jallavik.Cms.UserData> retList;
            var criteria = new Jallavik.Cms.User.UserCriteria();
            criteria.ReturnCustomProperties = includeCustomProperties;
            criteria.AddFilter(UserProperty.Id, CriteriaFilterOperator.EqualTo, id);
            // With IncludeNonVerifiedUsers, the filter is IsActivated equal to false rather than
            // IsDeleted equal to false. GetList adds its own IsDeleted filter only when neither
            // filter is present, so such a call has no IsDeleted filter at all.
            if (IncludeNonVerifiedUsers)
            {
                criteria.AddFilter(UserProperty.IsActivated, CriteriaFilterOperator.EqualTo, false);
            }
            else
            {
                criteria.AddFilter( UserProperty.IsDeleted, CriteriaFilterOperator.EqualTo, false);
            };
            retList = GetList(criteria);
            if (retList != null && retList.Count > 0)
            {
                return retList[0];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Returns one page of users matching the criteria and writes the total into
        /// criteria.PagingInfo.TotalRecords, so the criteria and its PagingInfo must not be null.
        /// Custom properties load only for a UserCriteria with ReturnCustomProperties set.
        /// </summary>
        public List<Jallavik.Cms.UserData> GetList(Jallavik.Cms.Common.Criteria<Jallavik.Cms.User.UserProperty> criteria)
        {
            List<Jallavik.Cms.UserData> list = new List<Jallavik.Cms.UserData>();
            bool hasCustomProperties = false;
            // Visibility rule for callers other than the internal admin: a row is kept when
            // cms_CanViewActivityList returns 1 for that user and the caller, or when the row is
            // the caller's own. The caller's id is concatenated into the SQL text.
            string requiredFilter = " dbo.cms_CanViewActivityList(user_id," + RequestInformation.UserId + ")=1 OR user_id=" + RequestInformation.UserId;
            UserCriteria userCriteria = criteria as UserCriteria;
            if (userCriteria != null)
            {
                // Unless the caller already filters on IsDeleted or IsActivated, deleted users are
                // excluded by default; criteria that are not UserCriteria get neither this default
                // nor custom properties.
                if (userCriteria.FindFieldFilter(UserProperty.IsDeleted) == null && userCriteria.FindFieldFilter(UserProperty.IsActivated) == null )
                {
                    userCriteria.AddFilter(UserProperty.IsDeleted, CriteriaFilterOperator.EqualTo, false);
                }
                hasCustomProperties = userCriteria.ReturnCustomProperties;
            }
            // For the internal admin this leaves RequiredFilterSql as it is; every other caller
            // gets the visibility rule.
            if (RequestInformation.UserId != EkConstants.InternalAdmin)
            {
                criteria.RequiredFilterSql = requiredFilter;
            }

            Dictionary<UserProperty, string> columnMap = GetColumnMap();
            using (SqlConnection connection = new System.Data.SqlClient.SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    criteria.PopulateCommand(command, columnMap, View_UserListView);
                    connection.Open();
                    // Ids are collected as strings in row order so that the custom property loop
                    // can run after this reader, and with it the connection, has closed.
                    List<string> userIdList = new List<string>();
                    using (System.Data.Common.DbDataReader reader = command.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            list.Add(GetUserDataFromReader(reader));

                            userIdList.Add(reader["user_id"].ToString());
                        }

                        // The second result set must hold a row whose first column is the Int32
                        // total; for example, 120 matches shown 20 per page give 20 list entries
                        // and TotalRecords 120.
                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                    // The same command object is reused: two parameters are added and the text is
                    // replaced, so parameters added earlier stay on the command alongside them.
                    if (hasCustomProperties)
                    {
                        var userIdParam = new SqlParameter();
                        userIdParam.ParameterName = "@userId";
                        userIdParam.SqlDbType = System.Data.SqlDbType.BigInt;
                        userIdParam.Direction = System.Data.ParameterDirection.Input;
                        command.Parameters.Add(userIdParam);

                        var langParam = new SqlParameter();
                        langParam.ParameterName = "@userLanguage";
                        langParam.SqlDbType = System.Data.SqlDbType.Int;
                        langParam.Direction = System.Data.ParameterDirection.Input;
                        command.Parameters.Add(langParam);

                        // The first branch returns the user's stored values in the given language.
                        // The second adds null-valued rows for each definition of object type 2 or
                        // 8 in that language whose label is not among the user's property names in
                        // any language, so definitions without a stored value still appear. Rows
                        // are ordered by DefinitionId.
                        command.CommandText = @"SELECT DataId, userId, DefinitionId, DefinitionName, content_language, value_type
		                                                   , [required], value_bool, value_date, value_string, value
	                                                FROM [UserCustomPropertyListView] 
		                                            WHERE userId = @userId AND content_language = @userLanguage

                                                    UNION

                                                    SELECT null, @userId as UserId, Id as DefinitionId, label as DefinitionName, content_language, value_type
	                                                       ,[required], null as value_bool, null as value_date, null as value_string, null as value
	                                                FROM [dynamic_definition_tbl]
		                                            WHERE label NOT IN
                                                    (
                                                        SELECT DefinitionName 
                                                        FROM [UserCustomPropertyListView] 
									                    WHERE userId = @userId
                                                    )
			                                        AND object_type in (2,8) AND content_language = @userLanguage
                                                    ORDER BY DefinitionId";

                        //get the custom properties for this user, for this language
                        foreach (string userId in userIdList)
                        {
                            // The id string from the first query is assigned to the BigInt
                            // parameter, and the language is the request's default content
                            // language for every user.
                            command.Parameters["@userId"].Value = userId;
                            command.Parameters["@userLanguage"].Value = this.RequestInformation.DefaultContentLanguage;

                            // The earlier reader used CloseConnection, so the connection is closed
                            // at this point and must be reopened; each pass closes it again when
                            // its reader is disposed, giving one round trip per returned user.
                            command.Connection.Open();
                            using (System.Data.Common.DbDataReader propertiesReader = command.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                            {
                                while (propertiesReader.Read())
                                {
                                    Jallavik.Cms.CustomAttribute customProperty = GetCustomPropertyFromReader(propertiesReader);
                                    //stick with this item in the list
                                    long userIdLong = EkFunctions.ReadDbLong(propertiesReader["userId"]);
                                    // Each row is matched back to its user by id; a row whose
                                    // userId is not in the current page is dropped.
                                    Jallavik.Cms.UserData user = list.Find(match => match.Id == userIdLong);
                                    if (user != null)
                                    {
                                        // AttributeList is an array, so each property is appended
                                        // by copying it into a list, adding the item and
                                        // converting back; a user with 3 properties ends with 4
                                        // after this row.
                                        List<Jallavik.Cms.CustomAttribute> propList = new List<Jallavik.Cms.CustomAttribute>();
                                        if (user.AttributeList != null)
                                        {
                                            propList = new List<Jallavik.Cms.CustomAttribute>(user.AttributeList);
                                        }
                                        propList.Add(customProperty);
                                        user.AttributeList = propList.ToArray();
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Reads the request user's login identity into a Hashtable keyed UserID, LoginNumber,
        /// MemberShipUser, AuthenticationToken and AuthenticationTokenExpire. Failures are logged,
        /// not thrown. The result is null if the failure comes before the table is created, empty
        /// if no user row is found, and possibly partly filled if reading fails midway.
        /// </summary>
        public Hashtable GetUserLoginIdentity()
        {
            Hashtable hshData = null;
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    // The left join keeps the user row even when there is no authentication state
                    // row, whose columns then come back as DBNull.
                    using (SqlCommand command = new SqlCommand("select u.user_id, ua.login_identification, u.membership_user, ua.authentication_token, ua.authentication_token_expire from users u left join user_authentication_state_tbl ua on u.user_id = ua.user_id where u.user_id=@user_id", connection))
                    {
                        command.CommandType = System.Data.CommandType.Text;
                        command.Parameters.Add("@user_id", System.Data.SqlDbType.BigInt).Value = this.RequestInformation.UserId;

                        connection.Open();
                        hshData = new Hashtable();
                        using (SqlDataReader sqlReader = command.ExecuteReader())
                        {
                            if (sqlReader.Read())
                            {
                                hshData.Add("UserID", sqlReader["user_id"]);
                                // A missing login_identification becomes 0 rather than DBNull.
                                hshData.Add("LoginNumber", Convert.IsDBNull(sqlReader["login_identification"]) ? 0 : sqlReader["login_identification"]);
                                hshData.Add("MemberShipUser", sqlReader["membership_user"]);
                                DateTime authTokenExpireTime = EkFunctions.ReadDbDate(sqlReader["authentication_token_expire"]);
                                string authToken = string.Empty;
                                //if the token hasn't expired then use it, otherwise set to empty string (and a new one will be created during login).
                                if (authTokenExpireTime > DateTime.UtcNow)
                                {
                                    authToken = sqlReader["authentication_token"].ToString();
                                }
                                hshData.Add("AuthenticationToken", authToken);
                                // The expiry is stored whether or not the token was kept, so an
                                // empty token can come with a past expiry.
                                hshData.Add("AuthenticationTokenExpire", authTokenExpireTime);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException("Method GetUserLoginIdentity failed - " + ex.Message); 
            }
            return hshData;
        }
        /// <summary>
        /// Format template whose {0} must be a query returning a user_id column; it joins every
        /// custom property row belonging to those users.
        /// </summary>
        private string GetCustomPropertySql()
        {
            return @"select
	                    *
                    from UserCustomPropertyListView p
                    INNER JOIN(
	                    {0}
                    )u on u.user_id = p.userId";
        }

        /// <summary>
        /// Builds one CustomAttribute from a property row; lookups such as definitionId for
        /// DefinitionId rely on SqlDataReader falling back to a case-insensitive match when no
        /// exact name exists.
        /// </summary>
        private Jallavik.Cms.CustomAttribute GetCustomPropertyFromReader(System.Data.Common.DbDataReader reader)
        {
            var customAttribute = new Jallavik.Cms.CustomAttribute();
            customAttribute.Id = EkFunctions.ReadLongValue(reader["definitionId"], 0);
            customAttribute.DataID = EkFunctions.ReadDbLongNumber(reader["Dataid"], 0);
            customAttribute.Language = EkFunctions.ReadDbWholeNumber(reader["content_language"]);
            customAttribute.Name = reader["definitionName"].ToString();
            customAttribute.IsRequired = EkFunctions.ReadDbBool(reader["Required"]);

            // determine attribute value type and set property accordingly
            customAttribute.ValueType = (Jallavik.Cms.Common.EkEnumeration.CustomAttributeValueTypes)EkFunctions.ReadDbWholeNumber(reader["value_type"]);
            // The value column follows the value type: value_bool for Boolean, value_date for
            // DateTime and value_string for any other type. Rows from the null-valued query branch
            // give an empty string in the default case, since DBNull.ToString() returns one.
            switch (customAttribute.ValueType)
            {
                case Jallavik.Cms.Common.EkEnumeration.CustomAttributeValueTypes.BooleanType:
                    customAttribute.Value = EkFunctions.ReadDbBool(reader["value_bool"]);
                    break;
                case Jallavik.Cms.Common.EkEnumeration.CustomAttributeValueTypes.DateTimeType:
                    customAttribute.Value = EkFunctions.ReadDbDate(reader["value_date"]);
                    break;
                default:
                    customAttribute.Value = reader["value_string"].ToString();//manually convert to string, due to conversion errors.
                    break;
            }
            return customAttribute;
        }

        /// <summary>
        /// Maps each UserProperty usable in criteria to its column in cms_UserListView; HashSalt
        /// maps to login_identification, the same column GetUserDataFromReader reads into
        /// LoginIdentification.
        /// </summary>
        private Dictionary<UserProperty, String> GetColumnMap()
        {
            return new Dictionary<UserProperty, String>{
                {UserProperty.Id, "user_id"},
                {UserProperty.Username, "user_name"},
                {UserProperty.FirstName, "first_name"},
                {UserProperty.LastName, "last_name"},
                {UserProperty.EditorOption, "editor_options"},
                {UserProperty.LanguageId, "language"},
                {UserProperty.Email, "email_address1"},
                {UserProperty.HashSalt, "login_identification"},
                {UserProperty.Domain, "user_domain"},
                {UserProperty.Path, "user_path"},
                {UserProperty.DateCreated, "date_created"},
                {UserProperty.LastLoginDate, "last_login_date"},
                {UserProperty.LoginAttempts, "login_attempts"},
                {UserProperty.DisplayName, "display_name"},
                {UserProperty.Signature, "signature"},
                {UserProperty.IsAcceptedTerms, "accepted_terms"},
                {UserProperty.Avatar, "avatar"},
                {UserProperty.Address, "address"},
                {UserProperty.Latitude, "latitude"},
                {UserProperty.Longitude, "longitude"},
                {UserProperty.IsCommunityMember, "membership_user"},
                {UserProperty.AuthenticationTypeId, "authentication_type_id"},
                {UserProperty.AuthenticationUserId, "authentication_user_id"},
                {UserProperty.IsDeleted, "user_deleted"},
                {UserProperty.DisableMessaging, "disable_messaging"},
                {UserProperty.AuthGuid, "VerifyGuid"},
                {UserProperty.IsActivated, "IsActivated"},
                {(UserProperty)UserAuthenticationTokenProperty, "authentication_token"},
                {UserProperty.AuthenticationTokenExpires, "authentication_token_expire"},
                {UserProperty.LastPasswordChangeDate, "last_password_change"},
                {UserProperty.Description, "description"},
                {UserProperty.DateModified, "last_edit_date"}
            };
        }

        /// <summary>
        /// Maps one cms_UserListView row to UserData; each listed column is read by name, so all of
        /// them must be in the result set.
        /// </summary>
        private Jallavik.Cms.UserData GetUserDataFromReader(System.Data.Common.DbDataReader reader)
        {
            var userData = new Jallavik.Cms.UserData();
            userData.Id = EkFunctions.ReadDbLong(reader["user_id"]);
            userData.Username = EkFunctions.ReadDbString(reader["user_name"]);
            userData.FirstName = EkFunctions.ReadDbString(reader["first_name"]);
            userData.LastName = EkFunctions.ReadDbString(reader["last_name"]);
            userData.EditorOption = EkFunctions.ReadDbString(reader["editor_options"]);
            userData.LanguageId = EkFunctions.ReadIntegerValue(reader["language"], 0);
            userData.Email = EkFunctions.ReadDbString(reader["email_address1"]);
            userData.LoginIdentification = EkFunctions.ReadDbString(reader["login_identification"]);
            userData.IsDeleted = EkFunctions.ReadDbBool(reader["user_deleted"]);
            userData.Domain = EkFunctions.ReadDbString(reader["user_domain"]);
            userData.Path = EkFunctions.ReadDbString(reader["user_path"]);
            userData.IsMemberShip = EkFunctions.ReadDbBool(reader["membership_user"]);
            // Both dates are formatted for display in the request's user time zone, with an empty
            // string passed as the last argument.
            userData.DateCreated = EkFunctions.FormatDisplayDate(reader["date_created"], this.RequestInformation.UserTimeZone, String.Empty);
            userData.LastLoginDate = EkFunctions.FormatDisplayDate(reader["last_login_date"], this.RequestInformation.UserTimeZone, String.Empty);
            userData.LoginAttempts = (Int16)EkFunctions.ReadDbLongNumber(reader["login_attempts"], 0);
            // DisplayName falls back to first_name when display_name is null or empty; for
            // example, a null display_name with first_name Sam gives Sam.
            userData.DisplayName = (string.IsNullOrEmpty(EkFunctions.ReadDbString(reader["display_name"])) ? EkFunctions.ReadDbString(reader["first_name"]) : EkFunctions.ReadDbString(reader["display_name"]));
            userData.Signature = EkFunctions.ReadDbString(reader["signature"]);
            userData.AcceptedTerms = EkFunctions.ReadDbBool(reader["accepted_terms"]);
            userData.Avatar = EkFunctions.ReadDbString(reader["avatar"]);
            userData.Address = EkFunctions.ReadDbString(reader["address"]);
            userData.Latitude = (double)EkFunctions.ReadDbDecimal(reader["latitude"], 0);
            userData.Longitude = (double)EkFunctions.ReadDbDecimal(reader["longitude"]);
            userData.AuthenticationTypeId = EkFunctions.ReadDbLong(reader["authentication_type_id"]);
            userData.AuthenticationUserId = EkFunctions.ReadDbString(reader["authentication_user_id"]);
            userData.IsDisableMessage = (bool)EkFunctions.ReadDbBool(reader["disable_messaging"]);
            userData.LastPasswordChangeDate = (DateTime)EkFunctions.ReadDbDate(reader["last_password_change"]);
            userData.DateModified = (DateTime)EkFunctions.ReadDbDate(reader["last_edit_date"]);
            userData.AuthGuid = EkFunctions.ReadDbString(reader["VerifyGuid"]);
            // The description column is read as a session id and kept only when it parses as a
            // Guid; any other text leaves SessionId at its default.
            string sessionId = EkFunctions.ReadDbString(reader["description"]);
            Guid testGuid;
            if (!(String.IsNullOrEmpty(sessionId)) && Guid.TryParse(sessionId, out testGuid))
            {
                userData.SessionId = testGuid;
            }
            // The token is copied only onto the caller's own record, while the expiry below is
            // read for every row.
            if (this.RequestInformation.UserId == userData.Id)
            {
                //only do this to self
                userData.AuthenticationToken = EkFunctions.ReadDbString(reader["authentication_token"]);
            }
            userData.AuthenticationTokenExpires = (DateTime)EkFunctions.ReadDbDate(reader["authentication_token_expire"]);
            
            return userData;
        }
    }
}
