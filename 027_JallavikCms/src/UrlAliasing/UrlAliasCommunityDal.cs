/*
 * Reads and writes community URL alias rows in SQL Server, mostly through stored procedures, and
 * each call opens and disposes its own connection. GetListData runs a paged select. It resolves
 * column positions once through CreateOrdinal into the ordinal fields, then GetDataFromReader
 * turns each row into a UrlAliasCommunityData. AddData, UpdateData and DeleteData write through
 * their own procedures. An empty stored path becomes the "[Site Root]" label on read and is stored
 * back as empty. The static methods look up aliases by site and path, by user or by group, and
 * read columns by name.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;

using Jallavik.Cms.Common;

using JallavikCms = Jallavik.Cms.Common;

namespace Jallavik.Cms.UrlAliasing
{
    class UrlAliasCommunityDal
    {
        /// <summary>
        /// Column positions in the current result set. CreateOrdinal fills them and
        /// GetDataFromReader reads them, so they are only valid after CreateOrdinal has seen the
        /// same result set; until then each is 0.
        /// </summary>
        private int CommunityAliasId_Ordinal;
        private int SiteId_Ordinal;
        private int CommunityAliasType_Ordinal;
        private int LanguageId_Ordinal;
        private int AliasPath_Ordinal;
        private int FileExtension_Ordinal;
        private int IsEnabled_Ordinal;
        private int IsDefault_Ordinal;
        private int Example_Ordinal;
        private int ReplacementCharacter_Ordinal;
        private int SourceParmName_Ordinal;

        /// <summary>
        /// Returns the first row that GetListData yields for the given filter and order, using a
        /// fresh PagingInfo, so the row window follows that object's defaults. When nothing
        /// matches, the result is a new, empty UrlAliasCommunityData rather than null, so callers
        /// must test its fields, such as Id, to tell a miss from a hit.
        /// </summary>
        public Jallavik.Cms.Common.UrlAliasCommunityData GetItemData(string where, string orderBy)
        {
            List<Jallavik.Cms.Common.UrlAliasCommunityData> communityAliasData = new List<Cms.Common.UrlAliasCommunityData>();
            Jallavik.Cms.Common.UrlAliasCommunityData aliasData = new Jallavik.Cms.Common.UrlAliasCommunityData();

            communityAliasData = this.GetListData(new PagingInfo(), where, orderBy);
            if (communityAliasData.Count > 0)
            {
                aliasData = communityAliasData[0];
            }

            return aliasData;
        }

        /// <summary>
        /// Runs cms_UrlAliasCommunitySelect over the row window [StartRow, EndRow] and maps every
        /// returned row through CreateOrdinal and GetDataFromReader. The where and orderBy text go
        /// to the procedure as plain nvarchar parameters, and the procedure decides how to apply
        /// them. For paged calls the total page count is written back into the caller's PagingInfo,
        /// so the paging argument is changed in place as a second output.
        /// </summary>
        public List<Jallavik.Cms.Common.UrlAliasCommunityData> GetListData(PagingInfo paging, string where, string orderBy)
        {
            string sqlStatment = string.Empty;
            List<Jallavik.Cms.Common.UrlAliasCommunityData> communityAliasData = new List<Cms.Common.UrlAliasCommunityData>();
            int startRow = 0;
            int endRow = 0;

            startRow = paging.StartRow;
            endRow = paging.EndRow;
            // RecordsPerPage of 0 means unpaged: StartRow and EndRow are ignored and the window
            // becomes rows 1 to 10000. For example, StartRow 21 and EndRow 40 with RecordsPerPage
            // 0 still send 1 and 10000.
            if (paging.RecordsPerPage == 0)
            {
                startRow = 1;
                endRow = 10000;
            }

            using (SqlConnection myConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                SqlCommand mySqlCmd = myConnection.CreateCommand();
                mySqlCmd.CommandType = CommandType.StoredProcedure;
                mySqlCmd.CommandText = "cms_UrlAliasCommunitySelect";
                mySqlCmd.Parameters.Clear();
                mySqlCmd.Parameters.Add("@StartRow", SqlDbType.Int, 4).Value = startRow;
                mySqlCmd.Parameters.Add("@EndRow", SqlDbType.Int, 4).Value = endRow;
                mySqlCmd.Parameters.Add("@Where", SqlDbType.NVarChar).Value = where;
                mySqlCmd.Parameters.Add("@OrderBy", SqlDbType.NVarChar).Value = orderBy;
                myConnection.Open();
                using (SqlDataReader myData = mySqlCmd.ExecuteReader())
                {
                    // Ordinals are looked up once per result set and only when it has rows. On an
                    // empty result the read loop never runs, so the ordinal fields are never used
                    // unset.
                    if (myData.HasRows)
                    {
                        CreateOrdinal(myData);
                    }
                    while (myData.Read())
                    {
                        communityAliasData.Add(GetDataFromReader(myData));
                    }

                    // The procedure returns a second result set holding the page count in its
                    // first column. It is read only for paged calls, and only when NextResult
                    // finds that set; otherwise paging.TotalPages keeps whatever value it had.
                    if (paging.RecordsPerPage > 0 && myData.NextResult())
                    {
                        myData.Read();
                        int totalNbrPages = EkFunctions.ReadDbWholeNumber(myData[0], 0);
                        paging.TotalPages = totalNbrPages;
                    }
                }
            }

            return communityAliasData;
        }

        /// <summary>
        /// Inserts one alias row through cms_UrlAliasCommunityInsert and writes the new row id back
        /// into data.Id, so the same object can be used for later updates or deletes.
        /// </summary>
        public void AddData(Jallavik.Cms.Common.UrlAliasCommunityData data)
        {
            using (SqlConnection myConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                using (SqlCommand mySqlCmd = myConnection.CreateCommand())
                {
                    mySqlCmd.Parameters.Clear();
                    mySqlCmd.Parameters.Add("@SiteId", SqlDbType.BigInt).Value = data.SiteId;
                    mySqlCmd.Parameters.Add("@CommunityAliasType", SqlDbType.Int).Value = (int)data.CommunityAliasType;
                    mySqlCmd.Parameters.Add("@LanguageId", SqlDbType.Int).Value = data.LanguageId;
                    // Only the exact, case-sensitive label "[Site Root]" is turned back into an
                    // empty path, reversing what GetDataFromReader does on read. Any other
                    // spelling, such as "[site root]", would be stored literally.
                    mySqlCmd.Parameters.Add("@AliasPath", SqlDbType.NVarChar).Value = data.AliasPath == "[Site Root]" ? string.Empty : data.AliasPath;
                    mySqlCmd.Parameters.Add("@FileExtension", SqlDbType.VarChar).Value = data.FileExtension;
                    mySqlCmd.Parameters.Add("@IsEnabled", SqlDbType.Bit).Value = data.IsEnabled;
                    mySqlCmd.Parameters.Add("@IsDefault", SqlDbType.Bit).Value = data.IsDefault;
                    mySqlCmd.Parameters.Add("@Example", SqlDbType.VarChar).Value = data.Example;
                    mySqlCmd.Parameters.Add("@ReplacementCharacter", SqlDbType.NVarChar).Value = data.ReplacementCharacter;
                    mySqlCmd.Parameters.Add("@SourceParmName", SqlDbType.NVarChar).Value = data.SourceParmName;
                    // The id goes in as 0 and comes back from the procedure as an InputOutput
                    // value. If it came back as DBNull, Convert.ToInt64 would throw after the
                    // insert had already run.
                    mySqlCmd.Parameters.Add(new SqlParameter { ParameterName = "@CommunityAliasId", SqlDbType = SqlDbType.BigInt, Value = 0, Direction = ParameterDirection.InputOutput });
                    mySqlCmd.CommandText = "cms_UrlAliasCommunityInsert";
                    mySqlCmd.CommandType = System.Data.CommandType.StoredProcedure;
                    myConnection.Open();
                    mySqlCmd.ExecuteNonQuery();
                    // The value is only available after ExecuteNonQuery has finished, which is why
                    // it is read here and not earlier.
                    data.Id = Convert.ToInt64(mySqlCmd.Parameters["@CommunityAliasId"].Value);
                }
            }
        }

        /// <summary>
        /// Updates the row whose id is newData.Id through cms_UrlAliasCommunityUpdate, sending
        /// every field of newData. The only field read from oldData is IsDefault, so the procedure
        /// receives both the old and new default flags alongside the new values.
        /// </summary>
        public void UpdateData(Jallavik.Cms.Common.UrlAliasCommunityData newData, Jallavik.Cms.Common.UrlAliasCommunityData oldData)
        {
            using (SqlConnection myConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                using (SqlCommand mySqlCmd = myConnection.CreateCommand())
                {
                    mySqlCmd.Parameters.Clear();
                    mySqlCmd.Parameters.Add("@CommunityAliasId", SqlDbType.BigInt).Value = newData.Id;
                    mySqlCmd.Parameters.Add("@SiteId", SqlDbType.BigInt).Value = newData.SiteId;
                    mySqlCmd.Parameters.Add("@CommunityAliasType", SqlDbType.Int).Value = (int)newData.CommunityAliasType;
                    mySqlCmd.Parameters.Add("@LanguageId", SqlDbType.Int).Value = newData.LanguageId;
                    // Same "[Site Root]" to empty-path mapping as AddData, so a row read, edited
                    // and saved keeps an empty path for the site root.
                    mySqlCmd.Parameters.Add("@AliasPath", SqlDbType.NVarChar).Value = newData.AliasPath == "[Site Root]" ? string.Empty : newData.AliasPath;
                    mySqlCmd.Parameters.Add("@FileExtension", SqlDbType.VarChar).Value = newData.FileExtension;
                    mySqlCmd.Parameters.Add("@IsEnabled", SqlDbType.Bit).Value = newData.IsEnabled;
                    // @NewIsDefault and @OldIsDefault together let the procedure see whether the
                    // default flag changed, for example from false to true; it receives both
                    // flags, not just the new one.
                    mySqlCmd.Parameters.Add("@NewIsDefault", SqlDbType.Bit).Value = newData.IsDefault;
                    mySqlCmd.Parameters.Add("@OldIsDefault", SqlDbType.Bit).Value = oldData.IsDefault;
                    mySqlCmd.Parameters.Add("@Example", SqlDbType.VarChar).Value = newData.Example;
                    mySqlCmd.Parameters.Add("@ReplacementCharacter", SqlDbType.NVarChar).Value = newData.ReplacementCharacter;
                    mySqlCmd.Parameters.Add("@SourceParmName", SqlDbType.NVarChar).Value = newData.SourceParmName;
                    mySqlCmd.CommandText = "cms_UrlAliasCommunityUpdate";
                    mySqlCmd.CommandType = System.Data.CommandType.StoredProcedure;
                    myConnection.Open();
                    mySqlCmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Removes one alias row by id through cms_UrlAliasCommunityDelete. No rows are read back,
        /// so the caller gets no signal whether a row existed.
        /// </summary>
        public void DeleteData(long communityAliasId)
        {
            using (SqlConnection myConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                using (SqlCommand mySqlCmd = myConnection.CreateCommand())
                {
                    mySqlCmd.Parameters.Clear();
                    mySqlCmd.Parameters.Add("@CommunityAliasId", SqlDbType.BigInt).Value = communityAliasId;
                    mySqlCmd.CommandText = "cms_UrlAliasCommunityDelete";
                    mySqlCmd.CommandType = System.Data.CommandType.StoredProcedure;
                    myConnection.Open();
                    mySqlCmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Resolves all eleven column names to positions in the current result set. GetOrdinal
        /// throws IndexOutOfRangeException when a name is absent, so the select procedure must
        /// return every one of these columns.
        /// </summary>
        private void CreateOrdinal(SqlDataReader reader)
        {
            CommunityAliasId_Ordinal = reader.GetOrdinal("CommunityAliasId");
            SiteId_Ordinal = reader.GetOrdinal("SiteId");
            CommunityAliasType_Ordinal = reader.GetOrdinal("CommunityAliasType");
            LanguageId_Ordinal = reader.GetOrdinal("LanguageId");
            AliasPath_Ordinal = reader.GetOrdinal("AliasPath");
            FileExtension_Ordinal = reader.GetOrdinal("FileExtension");
            IsEnabled_Ordinal = reader.GetOrdinal("IsEnabled");
            IsDefault_Ordinal = reader.GetOrdinal("IsDefault");
            Example_Ordinal = reader.GetOrdinal("Example");
            ReplacementCharacter_Ordinal = reader.GetOrdinal("ReplacementCharacter");
            SourceParmName_Ordinal = reader.GetOrdinal("SourceParmName");
        }

        /// <summary>
        /// Builds one UrlAliasCommunityData from the reader's current row, using the positions
        /// cached by CreateOrdinal, so it must run after CreateOrdinal on the same result set. Id
        /// gets an explicit fallback of 0, while the other numbers use ReadDbLongNumber's or
        /// ReadDbWholeNumber's own default. Fields such as ObjectId, DisplayName, Target and
        /// AliasName are not in this select and stay at their defaults.
        /// </summary>
        private Jallavik.Cms.Common.UrlAliasCommunityData GetDataFromReader(SqlDataReader reader)
        {
            Jallavik.Cms.Common.UrlAliasCommunityData aliasData = new Jallavik.Cms.Common.UrlAliasCommunityData();

            aliasData.Id = JallavikCms.EkFunctions.ReadDbLongNumber(reader[CommunityAliasId_Ordinal], 0);
            aliasData.SiteId = JallavikCms.EkFunctions.ReadDbLongNumber(reader[SiteId_Ordinal]);
            // The stored integer is cast straight to the enum; C# allows a number with no matching
            // member, which then passes through as an unnamed enum value.
            aliasData.CommunityAliasType = (EkEnumeration.CommunityAliasType)EkFunctions.ReadDbWholeNumber(reader[CommunityAliasType_Ordinal]);
            aliasData.LanguageId = JallavikCms.EkFunctions.ReadDbWholeNumber(reader[LanguageId_Ordinal]);
            aliasData.AliasPath = JallavikCms.EkFunctions.ReadDbString(reader[AliasPath_Ordinal]);
            // An empty path is the alias at the site root. It is shown as a label, and AddData and
            // UpdateData store that label back as an empty path.
            if (string.IsNullOrEmpty(aliasData.AliasPath))
            {
                aliasData.AliasPath = "[Site Root]";
            }
            aliasData.FileExtension = JallavikCms.EkFunctions.ReadDbString(reader[FileExtension_Ordinal]);
            aliasData.IsEnabled = EkFunctions.ReadDbBool(reader[IsEnabled_Ordinal]);
            aliasData.IsDefault = EkFunctions.ReadDbBool(reader[IsDefault_Ordinal]);
            aliasData.Example = EkFunctions.ReadDbString(reader[Example_Ordinal]);
            aliasData.ReplacementCharacter = EkFunctions.ReadDbString(reader[ReplacementCharacter_Ordinal]);
            aliasData.SourceParmName = EkFunctions.ReadDbString(reader[SourceParmName_Ordinal]);
            return aliasData;
        }

        /// <summary>
        /// Looks up the alias that matches a site, path, page name and extension through
        /// cms_GetCommunityAliasTarget, reading only the first returned row. With no match it
        /// returns a new, empty object. Columns are read by name here, so this result adds
        /// ObjectId, DisplayName, Target and AliasName, and leaves Id and LanguageId unset.
        /// </summary>
        public static Jallavik.Cms.Common.UrlAliasCommunityData GetTargetUrl(long siteId, string aliasPath, string pageName, string fileExtension)
        {
            Jallavik.Cms.Common.UrlAliasCommunityData aliasData = new Jallavik.Cms.Common.UrlAliasCommunityData();
            using (SqlConnection myConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                SqlCommand mySqlCmd = myConnection.CreateCommand();
                mySqlCmd.CommandType = CommandType.StoredProcedure;
                mySqlCmd.CommandText = "cms_GetCommunityAliasTarget";
                mySqlCmd.Parameters.Clear();
                mySqlCmd.Parameters.Add("@SiteId", SqlDbType.BigInt, 4).Value = siteId;
                mySqlCmd.Parameters.Add("@AliasPath", SqlDbType.NVarChar).Value = aliasPath;
                mySqlCmd.Parameters.Add("@PageName", SqlDbType.VarChar).Value = pageName;
                mySqlCmd.Parameters.Add("@FileExtension", SqlDbType.VarChar).Value = fileExtension;
                myConnection.Open();
                using (SqlDataReader myData = mySqlCmd.ExecuteReader())
                {
                    // Read is called once, so if the procedure returns several rows, only the
                    // first one is used.
                    if (myData.Read())
                    {
                        aliasData.SiteId = JallavikCms.EkFunctions.ReadDbLongNumber(myData["SiteId"]);
                        aliasData.CommunityAliasType = (EkEnumeration.CommunityAliasType)EkFunctions.ReadDbWholeNumber(myData["CommunityAliasType"]);
                        // Unlike GetDataFromReader, an empty AliasPath is kept empty here and not
                        // replaced by the "[Site Root]" label.
                        aliasData.AliasPath = JallavikCms.EkFunctions.ReadDbString(myData["AliasPath"]);
                        aliasData.FileExtension = JallavikCms.EkFunctions.ReadDbString(myData["FileExtension"]);
                        aliasData.IsEnabled = EkFunctions.ReadDbBool(myData["IsEnabled"]);
                        aliasData.IsDefault = EkFunctions.ReadDbBool(myData["IsDefault"]);
                        aliasData.ObjectId = JallavikCms.EkFunctions.ReadDbLongNumber(myData["ObjectId"]);
                        aliasData.DisplayName = JallavikCms.EkFunctions.ReadDbString(myData["DisplayName"]);
                        aliasData.Target = JallavikCms.EkFunctions.ReadDbString(myData["Target"]);
                        aliasData.AliasName = JallavikCms.EkFunctions.ReadDbString(myData["AliasName"]);
                    }
                }
            }
            return aliasData;
        }

        /// <summary>
        /// Returns the first alias row cms_GetUserAlias gives for one user id, mapped with the same
        /// by-name columns as GetTargetUrl. An empty object comes back when the user has none.
        /// </summary>
        public static Jallavik.Cms.Common.UrlAliasCommunityData GetUserAlias(long userId)
        {
            Jallavik.Cms.Common.UrlAliasCommunityData aliasData = new Jallavik.Cms.Common.UrlAliasCommunityData();
            using (SqlConnection myConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                SqlCommand mySqlCmd = myConnection.CreateCommand();
                mySqlCmd.CommandType = CommandType.StoredProcedure;
                mySqlCmd.CommandText = "cms_GetUserAlias";
                mySqlCmd.Parameters.Clear();
                mySqlCmd.Parameters.Add("@UserId", SqlDbType.BigInt).Value = userId;
                myConnection.Open();
                using (SqlDataReader myData = mySqlCmd.ExecuteReader())
                {
                    if (myData.Read())
                    {
                        aliasData.SiteId = JallavikCms.EkFunctions.ReadDbLongNumber(myData["SiteId"]);
                        aliasData.CommunityAliasType = (EkEnumeration.CommunityAliasType)EkFunctions.ReadDbWholeNumber(myData["CommunityAliasType"]);
                        aliasData.AliasPath = JallavikCms.EkFunctions.ReadDbString(myData["AliasPath"]);
                        aliasData.FileExtension = JallavikCms.EkFunctions.ReadDbString(myData["FileExtension"]);
                        aliasData.IsEnabled = EkFunctions.ReadDbBool(myData["IsEnabled"]);
                        aliasData.IsDefault = EkFunctions.ReadDbBool(myData["IsDefault"]);
                        aliasData.ObjectId = JallavikCms.EkFunctions.ReadDbLongNumber(myData["ObjectId"]);
                        aliasData.DisplayName = JallavikCms.EkFunctions.ReadDbString(myData["DisplayName"]);
                        aliasData.Target = JallavikCms.EkFunctions.ReadDbString(myData["Target"]);
                        aliasData.AliasName = JallavikCms.EkFunctions.ReadDbString(myData["AliasName"]);
                    }
                }
            }
            return aliasData;
        }

        /// <summary>
        /// Like GetUserAlias but keeps every row the procedure returns, each in a new object, in
        /// the order they arrive. The result is an empty list, not null, when none match.
        /// </summary>
        public static List<Jallavik.Cms.Common.UrlAliasCommunityData> GetUserAliasList(long userId)
        {
            List<Jallavik.Cms.Common.UrlAliasCommunityData> aliasList = new List<Jallavik.Cms.Common.UrlAliasCommunityData>();
            using (SqlConnection myConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                SqlCommand mySqlCmd = myConnection.CreateCommand();
                mySqlCmd.CommandType = CommandType.StoredProcedure;
                mySqlCmd.CommandText = "cms_GetUserAliasList";
                mySqlCmd.Parameters.Clear();
                mySqlCmd.Parameters.Add("@UserId", SqlDbType.BigInt).Value = userId;
                myConnection.Open();
                using (SqlDataReader myData = mySqlCmd.ExecuteReader())
                {
                    // A new UrlAliasCommunityData is made for each row, so list entries never
                    // share an instance.
                    while (myData.Read())
                    {
                        Jallavik.Cms.Common.UrlAliasCommunityData aliasData = new Jallavik.Cms.Common.UrlAliasCommunityData();
                        aliasData.SiteId = JallavikCms.EkFunctions.ReadDbLongNumber(myData["SiteId"]);
                        aliasData.CommunityAliasType = (EkEnumeration.CommunityAliasType)EkFunctions.ReadDbWholeNumber(myData["CommunityAliasType"]);
                        aliasData.AliasPath = JallavikCms.EkFunctions.ReadDbString(myData["AliasPath"]);
                        aliasData.FileExtension = JallavikCms.EkFunctions.ReadDbString(myData["FileExtension"]);
                        aliasData.IsEnabled = EkFunctions.ReadDbBool(myData["IsEnabled"]);
                        aliasData.IsDefault = EkFunctions.ReadDbBool(myData["IsDefault"]);
                        aliasData.ObjectId = JallavikCms.EkFunctions.ReadDbLongNumber(myData["ObjectId"]);
                        aliasData.DisplayName = JallavikCms.EkFunctions.ReadDbString(myData["DisplayName"]);
                        aliasData.Target = JallavikCms.EkFunctions.ReadDbString(myData["Target"]);
                        aliasData.AliasName = JallavikCms.EkFunctions.ReadDbString(myData["AliasName"]);
                        aliasList.Add(aliasData);
                    }
                }
            }
            return aliasList;
        }

        /// <summary>
        /// Group counterpart of GetUserAlias: the first row from cms_GetGroupAlias for one group
        /// id, or an empty object when there is none.
        /// </summary>
        public static Jallavik.Cms.Common.UrlAliasCommunityData GetGroupAlias(long groupId)
        {
            Jallavik.Cms.Common.UrlAliasCommunityData aliasData = new Jallavik.Cms.Common.UrlAliasCommunityData();
            using (SqlConnection myConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                SqlCommand mySqlCmd = myConnection.CreateCommand();
                mySqlCmd.CommandType = CommandType.StoredProcedure;
                mySqlCmd.CommandText = "cms_GetGroupAlias";
                mySqlCmd.Parameters.Clear();
                mySqlCmd.Parameters.Add("@GroupId", SqlDbType.BigInt).Value = groupId;
                myConnection.Open();
                using (SqlDataReader myData = mySqlCmd.ExecuteReader())
                {
                    if (myData.Read())
                    {
                        aliasData.SiteId = JallavikCms.EkFunctions.ReadDbLongNumber(myData["SiteId"]);
                        aliasData.CommunityAliasType = (EkEnumeration.CommunityAliasType)EkFunctions.ReadDbWholeNumber(myData["CommunityAliasType"]);
                        aliasData.AliasPath = JallavikCms.EkFunctions.ReadDbString(myData["AliasPath"]);
                        aliasData.FileExtension = JallavikCms.EkFunctions.ReadDbString(myData["FileExtension"]);
                        aliasData.IsEnabled = EkFunctions.ReadDbBool(myData["IsEnabled"]);
                        aliasData.IsDefault = EkFunctions.ReadDbBool(myData["IsDefault"]);
                        aliasData.ObjectId = JallavikCms.EkFunctions.ReadDbLongNumber(myData["ObjectId"]);
                        aliasData.DisplayName = JallavikCms.EkFunctions.ReadDbString(myData["DisplayName"]);
                        aliasData.Target = JallavikCms.EkFunctions.ReadDbString(myData["Target"]);
                        aliasData.AliasName = JallavikCms.EkFunctions.ReadDbString(myData["AliasName"]);
                    }
                }
            }
            return aliasData;
        }

        /// <summary>
        /// Group counterpart of GetUserAliasList: every row from cms_GetGroupAliasList for one
        /// group id, in the order the procedure returns them.
        /// </summary>
        public static List<Jallavik.Cms.Common.UrlAliasCommunityData> GetGroupAliasList(long groupId)
        {
            List<Jallavik.Cms.Common.UrlAliasCommunityData> aliasList = new List<Jallavik.Cms.Common.UrlAliasCommunityData>();
            using (SqlConnection myConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                SqlCommand mySqlCmd = myConnection.CreateCommand();
                mySqlCmd.CommandType = CommandType.StoredProcedure;
                mySqlCmd.CommandText = "cms_GetGroupAliasList";
                mySqlCmd.Parameters.Clear();
                mySqlCmd.Parameters.Add("@GroupId", SqlDbType.BigInt).Value = groupId;
                myConnection.Open();
                using (SqlDataReader myData = mySqlCmd.ExecuteReader())
                {
                    while (myData.Read())
                    {
                        Jallavik.Cms.Common.UrlAliasCommunityData aliasData = new Jallavik.Cms.Common.UrlAliasCommunityData();
                        aliasData.SiteId = JallavikCms.EkFunctions.ReadDbLongNumber(myData["SiteId"]);
                        aliasData.CommunityAliasType = (EkEnumeration.CommunityAliasType)EkFunctions.ReadDbWholeNumber(myData["CommunityAliasType"]);
                        aliasData.AliasPath = JallavikCms.EkFunctions.ReadDbString(myData["AliasPath"]);
                        aliasData.FileExtension = JallavikCms.EkFunctions.ReadDbString(myData["FileExtension"]);
                        aliasData.IsEnabled = EkFunctions.ReadDbBool(myData["IsEnabled"]);
                        aliasData.IsDefault = EkFunctions.ReadDbBool(myData["IsDefault"]);
                        aliasData.ObjectId = JallavikCms.EkFunctions.ReadDbLongNumber(myData["ObjectId"]);
                        aliasData.DisplayName = JallavikCms.EkFunctions.ReadDbString(myData["DisplayName"]);
                        aliasData.Target = JallavikCms.EkFunctions.ReadDbString(myData["Target"]);
                        aliasData.AliasName = JallavikCms.EkFunctions.ReadDbString(myData["AliasName"]);
                        aliasList.Add(aliasData);
                    }
                }
            }
            return aliasList;
        }

        /// <summary>
        /// Maps a host name to its site id with an inline, parameterized query on dbo.SiteView. The
        /// name must equal SiteName as SQL Server compares it. With no match, ExecuteScalar gives
        /// null, and the result is whatever ReadDbLongNumber returns for null.
        /// </summary>
        public static long GetSiteId(string hostName)
        {
            string query = string.Empty;
            long retVal = 0;
            using (SqlConnection myConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                using (SqlCommand mySqlCmd = myConnection.CreateCommand())
                {
                    query = "select SiteId from dbo.SiteView where SiteName = @SiteName";
                    mySqlCmd.CommandText = query;
                    mySqlCmd.Parameters.Add("@SiteName", SqlDbType.NVarChar).Value = hostName;
                    myConnection.Open();
                    // ExecuteScalar takes only the first column of the first row, so if several
                    // sites share a name, one of their ids is returned.
                    retVal = JallavikCms.EkFunctions.ReadDbLongNumber(mySqlCmd.ExecuteScalar());
                }
            }
            return retVal;
        }

        /// <summary>
        /// Counts the alias rows of one CommunityAliasType in dbo.UrlAliasCommunity_tbl, over every
        /// site and whether enabled or not. For example, two sites each with one row of that type
        /// give 2.
        /// </summary>
        public int GetCountForCommunityType(EkEnumeration.CommunityAliasType aliasType)
        {
            string query = string.Empty;
            int retVal = 0;
            using (SqlConnection myConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                using (SqlCommand mySqlCmd = myConnection.CreateCommand())
                {
                    query = "Select Count(*) from dbo.UrlAliasCommunity_tbl where CommunityAliasType = @CommunityAliasType";
                    mySqlCmd.CommandText = query;
                    mySqlCmd.Parameters.Add("@CommunityAliasType", SqlDbType.Int).Value = (int)aliasType;
                    myConnection.Open();
                    // Count(*) always returns a single row, so the scalar is a number even when no
                    // rows match, and the result is then 0.
                    retVal = JallavikCms.EkFunctions.ReadDbWholeNumber(mySqlCmd.ExecuteScalar());
                }
            }
            return retVal;
        }
    }
}
