/*
 * Reads and writes locale definitions in the language_type table through stored procedures and
 * criteria queries, and works out flag image URLs for them. GetList is the single read path:
 * GetItem wraps it with an ID filter, and GetDataFromReader turns each row into a LocaleData,
 * deriving the language state, text direction and culture defaults and resolving a flag URL. Flag
 * URLs come from FlagBasePath and the per-instance _flagUrls cache. For IDs above 0xFFFF the flag
 * lookup calls back into GetItem, so the cache is filled before that call to stop the lookup
 * repeating. Add, Update, Delete and the usage, fallback and content-language checks each open
 * their own connection.
 */
namespace Jallavik.Cms.DataIO
{
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Localization;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.IO;
    using System.Web;

    internal class LocaleDal : BaseBusinessDal, ILocaledal
    {
        /// <summary>
        /// Built lazily by FlagBasePath and kept for the life of this instance.
        /// </summary>
        private string _flagBasePath;
        /// <summary>
        /// Per-instance cache from language ID to resolved flag URL, created on first use by
        /// GetFlagUrlByLanguageID. Entries are added only when a flag file is found on disk or, for
        /// IDs above 0xFFFF, when the default URL is stored.
        /// </summary>
        private Dictionary<int, string> _flagUrls;

        #region Constructor

        public LocaleDal(EkRequestInformation requestInformation) : base(requestInformation)
        {

        }

        /// <summary>
        /// Passes null to the base in place of request information.
        /// </summary>
        private LocaleDal() : base(null)
        {

        }

        #endregion


        #region ILocale Members

        public bool AddEnabled()
        {
            return true;
        }


        public void Add(LocaleData data)
        {
            using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = "l10n_language_type_Insert";
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Clear();
                    command.Parameters.Add(new SqlParameter("@language_id", data.Id)).Direction = ParameterDirection.InputOutput;
                    command.Parameters.AddWithValue("@language_name", data.EnglishName);
                    command.Parameters.AddWithValue("@language_image_path", string.Empty);
                    command.Parameters.AddWithValue("@display_charset", "utf-8");
                    command.Parameters.AddWithValue("@activated", data.Enabled ? 1 : 0);
                    command.Parameters.AddWithValue("@browser_code", data.LangCode);
                    command.Parameters.AddWithValue("@reading_direction", data.Direction);
                    command.Parameters.AddWithValue("@flag_file", data.FlagFile);
                    command.Parameters.AddWithValue("@xml_lang", data.XmlLang);
                    command.Parameters.AddWithValue("@site_enabled", data.SiteEnabled ? 1 : 0);
                    command.Parameters.AddWithValue("@local_name", data.NativeName);
                    command.Parameters.AddWithValue("@lcid", data.LCID);
                    command.Parameters.AddWithValue("@uiculture", data.UICulture);
                    command.Parameters.AddWithValue("@culture", data.Culture);
                    command.Parameters.AddWithValue("@loc", data.Loc);
                    command.Parameters.AddWithValue("@fallback_id", data.FallbackId);

                    connection.Open();
                    command.ExecuteNonQuery();
                    data.Id = (int)command.Parameters["@language_id"].Value;
                }
            }
        }

        public void Update(LocaleData data)
        {
            using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.Parameters.Clear();
                    command.Parameters.AddWithValue("@language_id", data.Id);
                    command.Parameters.AddWithValue("@language_name", data.EnglishName);
                    command.Parameters.AddWithValue("@language_image_path", string.Empty);
                    command.Parameters.AddWithValue("@display_charset", "utf-8");
                    command.Parameters.AddWithValue("@activated", data.Enabled ? 1 : 0);
                    command.Parameters.AddWithValue("@browser_code", data.LangCode);
                    command.Parameters.AddWithValue("@reading_direction", data.Direction);
                    command.Parameters.AddWithValue("@flag_file", data.FlagFile);
                    command.Parameters.AddWithValue("@xml_lang", data.XmlLang);
                    command.Parameters.AddWithValue("@site_enabled", data.SiteEnabled ? 1 : 0);
                    command.Parameters.AddWithValue("@local_name", data.NativeName);
                    command.Parameters.AddWithValue("@lcid", data.LCID);
                    command.Parameters.AddWithValue("@uiculture", data.UICulture);
                    command.Parameters.AddWithValue("@culture", data.Culture);
                    command.Parameters.AddWithValue("@loc", data.Loc);
                    command.Parameters.AddWithValue("@fallback_id", data.FallbackId);

                    command.CommandText = "l10n_language_type_Update";
                    command.CommandType = CommandType.StoredProcedure;
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Removes one locale by ID. Unlike the readers, it does not catch or log errors.
        /// </summary>
        public void Delete(int id)
        {
            using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.Parameters.Clear();
                    command.Parameters.AddWithValue("@language_id", id);
                    command.CommandText = "l10n_language_type_Delete";
                    command.CommandType = CommandType.StoredProcedure;
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }
                        
        /// <summary>
        /// Looks up one locale by filtering GetList on Id and returns the first match, or null when
        /// none is found. Errors are logged and rethrown.
        /// </summary>
        public LocaleData GetItem(int id)
        {
            try
            {
                List<LocaleData> locales;
                var criteria = new Criteria<LocaleProperty>();
                criteria.AddFilter(LocaleProperty.Id, CriteriaFilterOperator.EqualTo, id);
                locales = this.GetList(criteria);

                if (null != locales && locales.Count > 0)
                {
                    return locales[0];
                }

                return null;
            }
            catch (Exception ex) { Jallavik.Cms.Instrumentation.Log.WriteError(ex); throw; }
        }

        /// <summary>
        /// Adds an Id-not-equal-to-0 filter to the caller's criteria, so rows with language_id 0
        /// never appear and the same criteria object gains that filter again on each call.
        /// PopulateCommand builds the query against language_type using the column map.
        /// </summary>
        public List<LocaleData> GetList(Criteria<LocaleProperty> criteria)
        {
            try
            {
                criteria.AddFilter(LocaleProperty.Id, CriteriaFilterOperator.IsNotEqualTo, 0);
                var returnList = new List<LocaleData>();
                Dictionary<LocaleProperty, string> colMap = this.GetColumnMap();

                using (var connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        criteria.PopulateCommand(command, colMap, "language_type");
                        connection.Open();

                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                returnList.Add(GetDataFromReader(reader));
                            }
                            // After the data rows, the reader moves to a second result set and
                            // takes its first column as the total count for paging, so the query
                            // built by PopulateCommand has to return that result set.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }

                return returnList;
            }
            catch (Exception ex) { Jallavik.Cms.Instrumentation.Log.WriteError(ex); throw; }
        }

        private Dictionary<LocaleProperty, string> GetColumnMap()
        {
            return new Dictionary<LocaleProperty, string> { 
                { LocaleProperty.Id, "language_id" }, 
                { LocaleProperty.LCID, "lcid" }, 
                { LocaleProperty.Enabled, "activated" }, 
                { LocaleProperty.SiteEnabled, "site_enabled" }, 
                { LocaleProperty.EnglishName, "language_name" }, 
                { LocaleProperty.NativeName, "local_name" }, 
                { LocaleProperty.Direction, "reading_direction" }, 
                { LocaleProperty.Loc, "loc" }, 
                { LocaleProperty.Culture, "culture" }, 
                { LocaleProperty.UICulture, "uiculture" }, 
                { LocaleProperty.LangCode, "browser_code" }, 
                { LocaleProperty.XmlLang, "xml_lang" }, 
                { LocaleProperty.FlagFile, "flag_file" }, 
                { LocaleProperty.FallbackId, "fallback_id" } 
            };
        }

        /// <summary>
        /// Builds a LocaleData from one row, filling in values the table may leave blank.
        /// </summary>
        private LocaleData GetDataFromReader(DbDataReader reader)
        {
            int languageId = EkFunctions.ReadDbWholeNumber( reader["language_id"] );
            // A missing lcid falls back to the language ID itself.
            int lcid = EkFunctions.ReadIntegerValue(reader["lcid"], languageId);
            bool enabled = EkFunctions.ReadDbBool(reader["activated"], 0, false);
            bool siteEnabled = EkFunctions.ReadDbBool(reader["site_enabled"]);

            // Site-enabled counts only when the locale is also activated. The state takes the
            // highest level that applies: activated 1 with site_enabled 1 gives SiteEnabled,
            // activated 1 with site_enabled 0 gives Enabled, and activated 0 gives Installed
            // whatever site_enabled holds.
            if (!enabled)
            {
                siteEnabled = false;
            }

            LanguageState state = LanguageState.Installed;

            if (siteEnabled)
            {
                state = LanguageState.SiteEnabled;
            }
            else if (enabled)
            {
                state = LanguageState.Enabled;
            }

            string englishName = EkFunctions.ReadDbString(reader["language_name"]);
            string nativeName = EkFunctions.ReadDbString(reader["local_name"]);
            string direction = EkFunctions.ReadDbString(reader["reading_direction"]);
            // Only the exact lowercase text rtl marks right-to-left; any other value, including
            // RTL, is treated as left-to-right.
            bool rtl = "rtl" == direction;

            string langCode = EkFunctions.ReadDbString(reader["browser_code"]);            
            string xmlLang = EkFunctions.ReadDbString(reader["xml_lang"]);

            // loc, culture and uiculture each fall back to xml_lang when null or empty.
            string loc = EkFunctions.ReadDbString(reader["loc"]);
            if (string.IsNullOrEmpty(loc))
            {
                loc = xmlLang;
            }
            string culture = EkFunctions.ReadDbString(reader["culture"]);
            if (string.IsNullOrEmpty(culture))
            {
                culture = xmlLang;
            }
            string uiculture = EkFunctions.ReadDbString(reader["uiculture"]);
            if (string.IsNullOrEmpty(uiculture))
            {
                uiculture = xmlLang;
            }
            string flagFile = EkFunctions.ReadDbString(reader["flag_file"]);
            // Resolving the flag here can call GetFlagUrlByLanguageID, which for IDs above 0xFFFF
            // calls back into GetItem and so into this method again.
            string flagUrl = this.ResolveFlagUrl(languageId, flagFile);

            // A missing fallback_id becomes 0.
            int fallbackId = EkFunctions.ReadIntegerValue(reader["fallback_id"], 0);

            return new LocaleData(languageId, lcid, englishName, nativeName,
                rtl, loc, culture, uiculture,
                langCode, xmlLang, flagFile, flagUrl, fallbackId, state);
        }

        /// <summary>
        /// Asks l10n_language_type_IsLocaleUsed for a scalar and returns true only when it is
        /// exactly 1; the result is cast straight to int.
        /// </summary>
        public bool IsLocaleUsed(int id)
        {
            using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.Parameters.Clear();
                    command.Parameters.AddWithValue("@language_id", id);
                    command.CommandText = "l10n_language_type_IsLocaleUsed";
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    connection.Open();
                    int res = (int)command.ExecuteScalar();
                    return (1 == res);
                }
            }
        }

        /// <summary>
        /// Same pattern as IsLocaleUsed, using l10n_language_type_IsFallbackLocale.
        /// </summary>
        public bool IsFallbackLocale(int id)
        {
            using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.Parameters.Clear();
                    command.Parameters.AddWithValue("@language_id", id);
                    command.CommandText = "l10n_language_type_IsFallbackLocale";
                    command.CommandType = CommandType.StoredProcedure;
                    connection.Open();
                    int res = (int)command.ExecuteScalar();
                    return (1 == res);
                }
            }
        }

        /// <summary>
        /// Picks the language to show content in. A preferred ID of 0 or less is replaced by the
        /// request's default content language before the procedure runs, and a procedure output of
        /// -1 or 0 is also mapped to that default. For example, with preferred 0 and default 1033,
        /// the procedure receives 1033 as both preferred and default, and an output of -1 returns
        /// 1033.
        /// </summary>
        public int GetContentLanguage(long contentId, int preferredLanguageId)
        {
            if (preferredLanguageId <= 0)
            {
                preferredLanguageId = this.RequestInformation.DefaultContentLanguage;
            }

            int contentLanguage = preferredLanguageId;

            using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = "l10n_GetContentLanguage";
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Clear();
                    command.Parameters.Add(SqlDbParameter.SqlOutParameter("@ContentLanguage", 0, DbType.Int32, 4));
                    command.Parameters.AddWithValue("@ContentId", contentId);
                    command.Parameters.AddWithValue("@PreferredLanguageId", preferredLanguageId);
                    command.Parameters.AddWithValue("@DefaultLanguageId", this.RequestInformation.DefaultContentLanguage);
                    command.Parameters.AddWithValue("@UserId", this.RequestInformation.UserId);

                    connection.Open();
                    command.ExecuteNonQuery();

                    // The output parameter is read only after ExecuteNonQuery has finished and is
                    // cast straight to int.
                    contentLanguage = (int)command.Parameters["@ContentLanguage"].Value;
                    
                    if (contentLanguage == -1 || contentLanguage == 0)
                    {
                        contentLanguage = this.RequestInformation.DefaultContentLanguage;
                    }
                }                
            }

            return contentLanguage;
        }

        #endregion

        #region private members

        /// <summary>
        /// Built on first read from the request's AppImgPath joined with flags, then reused. Null,
        /// not an empty string, marks it as unset.
        /// </summary>
        private string FlagBasePath
        {
            get
            {
                if (null == this._flagBasePath)
                {
                    return this._flagBasePath = EkFunctions.QualifyURL(this.RequestInformation.AppImgPath, "flags");
                }
                return this._flagBasePath;
            }
        }

        /// <summary>
        /// A stored flag file name is used first and joined to FlagBasePath without checking the
        /// disk. With an empty name, the URL comes from GetFlagUrlByLanguageID with flag0000.gif as
        /// the default image. Exceptions are passed to EkException.ThrowException.
        /// </summary>
        private string ResolveFlagUrl(int languageId, string flagFile)
        {
            string flagUrl = string.Empty;
            try
            {
                if (flagFile != string.Empty)
                {
                    flagUrl = EkFunctions.QualifyURL(this.FlagBasePath, flagFile);
                }
                else
                {
                    flagUrl = this.GetFlagUrlByLanguageID(languageId, "flag0000.gif");
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return flagUrl;
        }

        /// <summary>
        /// Returns a cached URL when one exists. Otherwise, IDs up to 0xFFFF are matched to files
        /// named flag plus the ID as four lowercase hex digits, with a related ID tried when that
        /// file is missing, and larger IDs use the flag file stored for the locale. Disk checks go
        /// through HttpContext.Current.Server.MapPath, so this needs a current web request.
        /// </summary>
        internal string GetFlagUrlByLanguageID(int languageID, string defaultImageUrl)
        {
            string toReturn = defaultImageUrl;
            try
            {
                if (null == this._flagUrls)
                {
                    this._flagUrls = new Dictionary<int, string>();
                }

                //check for directly match
                if (this._flagUrls.ContainsKey(languageID))
                {
                    toReturn = this._flagUrls[languageID];
                }
                //2 letter language codes
                else if (languageID <= 0xFFFF)
                {
                    // The default image is the result unless a file check below succeeds. Misses
                    // are not cached, so they repeat the disk check on every call.
                    toReturn = EkFunctions.QualifyURL(this.FlagBasePath, defaultImageUrl);

                    // For example, ID 1033 gives hex 0409 and the file flag0409.gif.
                    string hexLanguageID = string.Format("{0:x4}", languageID);
                    string imageUrl = EkFunctions.QualifyURL(this.FlagBasePath, string.Format("flag{0}.gif", hexLanguageID));
                    if (File.Exists(HttpContext.Current.Server.MapPath(imageUrl)))
                    {
                        toReturn = imageUrl;
                        this._flagUrls.Add(languageID, toReturn);
                    }
                    else if (!hexLanguageID.StartsWith("04"))
                    {
                        // Reached only when the direct file is missing and the hex ID does not
                        // start with 04. The last two hex digits are kept and a new first pair is
                        // chosen: 08 when they are 04 or 09, otherwise 04. For example, 0c0c
                        // becomes 040c (1036), 1404 becomes 0804 (2052) and 1009 becomes 0809
                        // (2057).
                        string region;

                        switch (hexLanguageID.Substring(2))
                        {
                            case "04":
                                region = "08";
                                break;
                            case "09":
                                region = "08";
                                break;
                            default:
                                region = "04";
                                break;

                        }

                        int newLanguageID = Convert.ToInt32(region + hexLanguageID.Substring(2), 16);
                        // A cached URL for the related ID is reused. A file found here is cached
                        // under the related ID, not the requested one, so the requested ID still
                        // misses the cache on the next call.
                        if (this._flagUrls.ContainsKey(newLanguageID))
                        {
                            toReturn = this._flagUrls[newLanguageID];
                        }
                        else
                        {
                            imageUrl = EkFunctions.QualifyURL(this.FlagBasePath, string.Format("flag{0:x4}.gif", newLanguageID));
                            if (File.Exists(HttpContext.Current.Server.MapPath(imageUrl)))
                            {
                                toReturn = imageUrl;
                                this._flagUrls.Add(newLanguageID, toReturn);
                            }
                        }
                    }
                }
                else
                {
                    // For IDs above 0xFFFF the default is cached before GetItem runs. GetItem
                    // reads the locale through GetDataFromReader, which for an empty flag_file
                    // calls back here with the same ID; the cached entry then returns at once
                    // instead of looping.
                    toReturn = EkFunctions.QualifyURL(this.FlagBasePath, defaultImageUrl);
                    this._flagUrls.Add(languageID, toReturn);

                    var locale = this.GetItem(languageID);

                    if (null != locale && !string.IsNullOrEmpty(locale.FlagFile))
                    {
                        // locale.FlagUrl is checked on disk, and it replaces the cached default
                        // only when the file exists; Remove followed by Add overwrites the
                        // existing entry.
                        string imageUrl = locale.FlagUrl;
                        if (File.Exists(HttpContext.Current.Server.MapPath(imageUrl)))
                        {
                            toReturn = imageUrl;
                            this._flagUrls.Remove(languageID);
                            this._flagUrls.Add(languageID, toReturn);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any error, including a NullReferenceException when there is no current
                // HttpContext, is passed to EkException.ThrowException.
                EkException.ThrowException(ex);
            }
            return toReturn;
        }

        #endregion
    }
}
