#region Using Directives

using System;
using System.Collections.Generic;
using System.Collections;
using System.Collections.Specialized;
using System.Configuration;
using System.Data.SqlClient;
using System.Data;
using System.Web;

using Jallavik.Cms.UrlAliasing;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Site;
#endregion

namespace Jallavik.Cms.UrlAliasing
{
	/// <summary>
	/// Static helpers for URL aliasing. Shared state (site cache, content and site objects) is
	/// static, so it lives for the whole application domain and is shared by every request.
	/// </summary>
	internal class Utilities
    {
        #region Members
		#region public



		/// <summary>
		/// Display text used to stand for the root of a site rather than a real path.
		/// </summary>
		public const string SiteRootLitral = "[Site Root]";
		#endregion
         #region Private
        private static readonly object padlock = new object();
        /// <summary>
        /// Maps a lower-cased host or site alias name to a lower-cased site path. Null until first
        /// built; built and rebuilt only under padlock.
        /// </summary>
        private static Dictionary<string, string> _SiteCache;
        /// <summary>
        /// Created lazily from the first caller's request information and then reused for all later
        /// calls, whoever the caller is.
        /// </summary>
        private static DataIO.EkContentRW _ContentRW;
        private static readonly string _connectionString = string.Empty;
        private static readonly string _sitePath = string.Empty;
        #endregion
        #endregion
       
        #region constructor
        /// <summary>
        /// Runs once per application domain. If the connection string entry is missing, the lookup
        /// yields null and reading ConnectionString throws, so the type fails to initialise.
        /// </summary>
        static Utilities()
        {
            _connectionString = ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"].ConnectionString;
            // The site path stays empty unless the setting holds a non-empty value.
            if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_sitePath"]))
            {
                _sitePath = ConfigurationManager.AppSettings["ek_sitePath"];
            }
        }
        #endregion

        #region Public methods
        /// <summary>
        /// Get content Id from requestInfo class, create a default language if not set
        /// </summary>
        /// <returns></returns>
        public static int GetContentLanguage(EkRequestInformation requestInfo)
        {
            int retVal = requestInfo.ContentLanguage;
                        
            // A value of -1 means no language was set on the request, so the default content
            // language is used instead.
            if (requestInfo.ContentLanguage == -1)
            {
                retVal = requestInfo.DefaultContentLanguage;
            }
            return retVal;
        }

        /// <summary>
        /// Convert a delmited list of file extentions into a list <Generic.string> 
        /// </summary>
        /// <param name="pageExtensions">Delimited file extentionsString</param>
        /// <returns>Generic list of file extentions</returns>
        public static List<string> GetFileExtList(string pageExtensions)
        {
            string[] StrArr = default(string[]);
            char[] delimitedChar = new char[] { ',' };
            List<string> fileExtList = new List<string>();
            try
            {
                // Splits on commas only and does not trim or drop empty entries. For example,
                // "aspx, htm," gives "aspx", " htm" and "".
                StrArr = pageExtensions.Split(delimitedChar);
                fileExtList = new List<string>(StrArr);
            }
            catch
            {
                // Rethrows unchanged; for example, a null input surfaces as the
                // NullReferenceException from Split.
                throw;
            }
            return fileExtList;
        }

        /// <summary>
        /// Returns a list of extentions for SQL La Format
        /// </summary>
        /// <param name="pageExtensions"></param>
        /// <returns></returns>
        public static string GetFileExtSqlFormat(string pageExtensions)
        {
            string SqlStr = string.Empty;
            List<string> fileExtList = GetFileExtList(pageExtensions);

            // Split always returns at least one element, so this branch is reached only through an
            // exception path, never from an empty string.
            if (fileExtList == null || fileExtList.Count == 0)
            {
                return string.Empty;
            }
            else
            {
                foreach (string strExt in fileExtList)
                {
                    // Doubles embedded single quotes so each extension becomes a quoted SQL string
                    // literal. For example, "aspx,htm" becomes 'aspx','htm'.
                    SqlStr += "'" + strExt.Replace("'", "''") + "',";
                }
                // Removes the trailing comma left by the loop.
                SqlStr = SqlStr.TrimEnd(new char[] { ',' });
            }
            return SqlStr;
        }

        /// <summary>
        /// Prepare a url by removing the site path
        /// </summary>
        /// <param name="url">Url to remvoe site path from</param>
        /// <param name="sitePath">site path</param>
        /// <returns>Url stripped of site path</returns>
        public static string PrepareUrl(Uri url, string sitePath)
        {
            string plainUrl = string.Empty;
            if (sitePath == null)
            {
                sitePath = string.Empty;
            }
            plainUrl = url.LocalPath.ToLower();
            // Removes every occurrence of the site path, not only a leading one. When the site
            // path is empty, Replace throws ArgumentException.
            plainUrl = plainUrl.Replace(sitePath.ToLower(), string.Empty);
          
            return plainUrl;
        }
     

        /// <summary>
        /// Rollback a transaction if it is not null and dispose of it.
        /// </summary>
        /// <param name="transaction">transaction to rollback</param>

        public static void RollBackTransaction(SqlTransaction transaction)
        {
            // Rollback throws if the transaction has already been committed or rolled back, so
            // callers should use this only on a live transaction.
            if (transaction !=null)
            {
                transaction.Rollback();
                transaction.Dispose();
            }

        }
        /// <summary>
        /// Close and dispose of a transaction
        /// </summary>
        /// <param name="transaction"></param>
        public static void CloseTransaction(SqlTransaction transaction)
        {
            // Disposes the connection rather than the transaction; this closes the connection and
            // releases it to the pool.
            if (transaction != null && transaction.Connection != null 
                && transaction.Connection.State == ConnectionState.Open)
            {
                transaction.Connection.Dispose();
            }
        }

        /// <summary>
        /// Convert an Enum to a List
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        public static List<T> EnumToList<T>()
        {
            Type enumType = typeof(T);

            // Can't use typeof(value enum) in c#, so we cast it to class check
            if (enumType.BaseType != typeof(Enum))
                throw new ArgumentException("T must be of type System.Enum");

            Array enumValArray = Enum.GetValues(enumType);
            List<T> enumValList = new List<T>(enumValArray.Length);

            // Unboxing to int throws InvalidCastException for enums whose underlying type is not
            // int.
            foreach (int val in enumValArray)
            {
                enumValList.Add((T)Enum.Parse(enumType, val.ToString()));
            }
            return enumValList;
        }

        /// <summary>
        /// Returns a string of invalid characters
        /// </summary>
        /// <param name="tildaSeperated">separate the characters with a tilde</param>
        /// <returns></returns>
        public static string InvalidCharacters( bool tildaSeperated)
        {
            // The tilde form is meant for splitting with '~', as HasInvalidCharacters does. The
            // two forms do not list the same characters.
            if (tildaSeperated)
            {
                return @",~\~<~>~ ~:~|~?~'~&~^~%~$~!~*~#";
            }
            else
            {
                return @",\<> :|?''^%$!*#";
            }
        }

        /// <summary>
        /// Chekc to see if the specified feature is enabled, currently only manual alias
        /// </summary>
        /// <returns></returns>
		public static bool IsLicensed(EkRequestInformation requestInfo)
		{
			return LicenseManager.IsFeatureEnable(requestInfo, Feature.UrlAliasingManual);
		}

        /// <summary>
        /// Checks to see if the site if multisite licensed
        /// </summary>
        /// <returns></returns>
        public static bool IsMultiSiteLicensed(EkRequestInformation requestInfo)
        {
			return LicenseManager.IsFeatureEnable(requestInfo, Feature.MultiSite);
        }
		
		/// <summary>
		/// Return a new Null class is needed to satisfy IDWS
		/// </summary>
		public static UrlAliasAutoData NullUrlAliasAutoData
		{
			// Each read returns a new instance, so callers can never share or change one
			// placeholder.
			get
			{
				return new UrlAliasAutoData(0,EkEnumeration.AutoAliasType.Taxonomy,0,string.Empty);
			}
		}

        /// <summary>
        /// Return a new Null list is needed to satisfy IDWS
        /// </summary>
        public static List<UrlAliasAutoData> NullListUrlAliasAutoData
        {
            get
            {
                return new List<UrlAliasAutoData>();
            }
        }

		/// <summary>
		/// Return a new Null class is needed to satisfy IDWS
		/// </summary>
		public static UrlAliasManualData NullUrlAliasManualData
		{
			get
			{
				return new UrlAliasManualData(0, 0, string.Empty,string.Empty);
			}
		}

		/// <summary>
		/// Return a new Null class is needed to satisfy IDWS
		/// </summary>
		public static UrlAliasRegExData NullUrlAliasRegExData
		{
			get
			{
				return new UrlAliasRegExData(string.Empty, 0, string.Empty,string.Empty);
			}
		}

		public static bool HasPermissions(EkRequestInformation requestInfo,Int64 UserId)
		{
			if (_ContentRW == null)
			{
				_ContentRW = new DataIO.EkContentRW(requestInfo);
			}
        	
            //check to see if adming
            if (IsAdmin(requestInfo))
            {
                return true;
            }
            
			//check to see if there is Url_Admin role
			if (_ContentRW.IsARoleMember((long)Jallavik.Cms.Common.EkEnumeration.CmsRoleIds.UrlAliasAdmins, UserId,false))
			{
				return true;
			}
			
            
            //admin command line user
            if (UserId == EkConstants.InternalAdmin)
			{
				return true;
			}


			if (_ContentRW.IsARoleMember((long)Jallavik.Cms.Common.EkEnumeration.CmsRoleIds.Administrators, UserId, false))
			{
				return true;
			}
			return false;
		}

        #region url format functions
        /// <summary>
        /// Returns the lower-cased local path with the site path removed, and the query string
        /// appended (case unchanged) when requested.
        /// </summary>
        public static string GetAliasUrl(Uri url, string sitePath, bool includeQuery)
        {
            string plainUrl = string.Empty;
			char[] delimitedChar = new char[] { '/' };

			if (sitePath == null)
            {
                sitePath = string.Empty;
            }
            
			//get the path from the request url, use this method to recognice diffrence domain with the same Code Base		                              
            plainUrl = url.LocalPath.ToLower();

			//We need to special case stripping the / out because that will remove it from all URLs in the case the 
			//"trailing slash" feature is enabled
			if (sitePath == "/")
			{
				plainUrl = plainUrl.TrimStart(delimitedChar);
			}
			else
			{
				plainUrl = plainUrl.Replace(sitePath.ToLower(), string.Empty);
			}
            
            
            if (includeQuery)
            {            
                plainUrl += url.Query;
            }
            return plainUrl;
        }

        public static string GetHost(Uri url, string sitePath)
        {
            string HostPath = string.Empty;
            char[] delimitedChar = new char[] { '/' };
            if (sitePath == null)
            {
                sitePath = string.Empty;
            }

            string siteHost = url.GetLeftPart(UriPartial.Authority).Replace(url.GetLeftPart(UriPartial.Scheme),string.Empty);

            if (sitePath == "/")
            {
                HostPath = siteHost;
            }
            else
            {
                HostPath = siteHost + sitePath.TrimEnd(delimitedChar);
            }
            return HostPath;
        }
        /// <summary>
        /// Check to see if the specified page name has a template attached, uses site path information and a list 
        /// of template paths to check the template
        /// </summary>
        /// <param name="pageName">Page Name, could be full url, middle or just page name</param>
        /// <param name="requestInfo"></param>
        /// <returns></returns>

        public static bool HasTemplate(string pageName, EkRequestInformation requestInfo)
        {
            UrlAliasManualDal manual = new UrlAliasManualDal(requestInfo);
            return manual.HasTemplate(pageName);

        }

        /// <summary>
        /// Convert the supplied targetLink to a DownloadAsset.aspx URL if it is not an image, if it is return it 
        /// return a string empty if none
        /// </summary>
        /// <param name="targetLink"></param>
        /// <param name="requestInfo"></param>
        /// <returns></returns>
        public static string GetAssetUrl(string targetLink, EkRequestInformation requestInfo)
        {
            string TargetAssetUrl = string.Empty;
            try
            {
                // An image extension keeps the link as it is; a link whose file name is
                // DownloadAsset.aspx is prefixed with the application path; anything else gives an
                // empty string.
                if (EkFunctions.IsImage(System.IO.Path.GetExtension(targetLink)))
                {
                    TargetAssetUrl = targetLink;
                }
                if (System.IO.Path.GetFileName(targetLink).ToLower() == "downloadasset.aspx")
                {
                    TargetAssetUrl = requestInfo.ApplicationPath + targetLink;
                }
                return TargetAssetUrl;
            }
            catch (Exception ex)
            {
                // Invalid path characters cause an exception here. The exception is logged and
                // swallowed, and the empty or partial result is returned.
                EkException.LogException(ex);
            }
            return TargetAssetUrl;
        }
		#endregion
		#region Tracing 
		public static void WriteToTrace(Tracing tracing, string text)
		{
			if (tracing != null)
			{
				tracing.AddLine(text);
			}
		}

        /// <summary>
        /// Using the provide host string get the site from the Site cache, if the site cache is empty it will call the 
        /// cache refresh, otherwise will just return the site information
        /// </summary>
        /// <param name="requestInfo"></param>
        /// <param name="host"></param>
        /// <returns>String; the site path attached to the host</returns>
        public static string GetSite(EkRequestInformation requestInfo, string host)
        {
            string SitePath = string.Empty;
            string SiteKey = string.Empty;

			DataIO.EkSiteRW SiteRW = new DataIO.EkSiteRW(requestInfo);

            //check to see if this is a staging site, if so find the production site for the site mapping
            if (requestInfo.IsStaging)
            {
                WriteToTrace("Get Site : This is a staging site, find the production host for the staging site.");
                List<FolderData> sites = SiteRW.GetSites();
                foreach (FolderData f in sites)
                {
                    WriteToTrace("Get Site : Site Mapping = Staging Domain" + f.DomainStaging + " Production domain = " + f.DomainProduction);
                    // Throws if a site has a null DomainStaging value.
                    if (f.DomainStaging.ToLower() == host.ToLower())
                    {
                        host = f.DomainProduction;
                        break;
                    }
                }
            }

            SiteKey = host.ToLower();
            lock (padlock)
            {
                // Only creation is locked. The lookups below read _SiteCache without the lock, so
                // they can run while RefreshSiteCache is clearing and refilling it.
                if (_SiteCache == null)
                {
                    CreateSiteCache(requestInfo);
                }
            }
            // Keys are lower-cased, so the host is matched case-insensitively. An unknown host
            // returns an empty string.
            if (_SiteCache.ContainsKey(SiteKey))
            {
                SitePath = _SiteCache[SiteKey];
            }
            if (UrlAliasSettingsBL.EnabledTracing)
            {
                WriteToTrace("Get Site :Look for Key in site cache= " + SiteKey);
                foreach (KeyValuePair<string,string> kvp  in _SiteCache )
                {
                    WriteToTrace("Get Site :Site Cache Key = " + kvp.Key + " | Value = " + kvp.Value);
                }
            }
            return SitePath;
        }

		/// <summary>
		/// Rebuilds the cache in place under the lock, keeping the same dictionary instance.
		/// </summary>
		public static void RefreshSiteCache(EkRequestInformation requestInfo)
		{
			lock (padlock)
			{
				CreateSiteCache(requestInfo);
			}
		}

		#endregion

        /// <summary>
        /// Caller must hold padlock. Sites from manual aliases map to themselves. Site alias names
        /// then map to their site name, and the first entry for a given key wins.
        /// </summary>
        private static void CreateSiteCache(EkRequestInformation requestInfo)
        {
            //get the different domains using the manual Alias to get the different 
            //domains use list by default,
            string Domain = string.Empty;
            string SitePath = string.Empty;

            Dictionary<long, string> SitesInAlias = default(Dictionary<long, string>);
			UrlAliasManualDal Manual = new UrlAliasManualDal(requestInfo);
            Settings.UrlAliasing.SiteAliasBI sab = new Settings.UrlAliasing.SiteAliasBI(requestInfo);
           
            if (_SiteCache == null)
            {
                _SiteCache = new Dictionary<string, string>();
            }
            _SiteCache.Clear();
            SitesInAlias = Manual.GetSiteList();
            foreach (KeyValuePair<long, string> kvp in SitesInAlias)
            {
                // Avoids a duplicate-key exception when two sites differ only in case.
                if (!_SiteCache.ContainsKey(kvp.Value.ToLower()))
                {
                    _SiteCache.Add(kvp.Value.ToLower(), kvp.Value.ToLower());
                }
            }

			//now get the different site alias names
			PagingInfo paging = new PagingInfo();
			// The arguments are a default paging object and 0.
			List<Jallavik.Cms.Common.SiteAliasData> siteAlias = sab.GetList(paging, 0);
			foreach (Jallavik.Cms.Common.SiteAliasData siteAliasData in siteAlias)
			{
			    Domain = string.Empty;
			    SitePath = string.Empty;

			    Domain = siteAliasData.SiteAliasName.ToLower();
			    SitePath = siteAliasData.SiteName.ToLower();
			    if (!_SiteCache.ContainsKey(Domain))
			    {
			        _SiteCache.Add(Domain, SitePath);
			    }
			}
        }

        /// <summary>
        /// Check to see if the current user is an administrator
        /// </summary>
        /// <param name="requestInfo"></param>
        /// <returns></returns>
        private static bool IsAdmin(EkRequestInformation requestInfo)
        {
            //admin command line user
            if (requestInfo.CallerId == EkConstants.InternalAdmin)
            {
                return true;
            }


            // Made from this caller's request information: EkSite keeps the caller and sign-in
            // cookie it was made with, and one shared object would answer for its first caller.
            EkSite site = new EkSite(requestInfo);

            Hashtable PermissionInfo = site.GetPermissions(0, CommonApi.SecurityType.Role, "IsAdmin");

            // Convert.ToBoolean of a missing (null) entry gives false.
            if (Convert.ToBoolean(PermissionInfo["IsAdmin"]))
            {
                return true;
            }
            return false;
        }

		/// <summary>
		/// Query the get home path and default for the default page
		/// passed but and the list of default 
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		public static string GetDefaultPage(string path)
		{
			string DefaultPage = string.Empty;
			char[] delimter = new char[] { ','};
			if (ConfigurationManager.AppSettings["ek_DefaultPage"] != null)
			{
			    string DefaultPageExt = ConfigurationManager.AppSettings["ek_DefaultPage"];
			    string[] DefaultPageList = DefaultPageExt.Split(delimter);
			    // Uses a backslash because the path is a file-system directory. The default page
			    // names are tried in configured order and the first existing file wins.
			    if (!path.EndsWith("\\"))
			    {
			        path = path + "\\";
			    }
			    string CheckPath=string.Empty;
			    foreach (string page in DefaultPageList)
			    {
			        CheckPath = path + page;
			        if (System.IO.File.Exists(CheckPath))
			        {
			            DefaultPage = page;
			            break;
			        }
			    }
			}
			return DefaultPage;
		}
		#region Query Actions
		/// <summary>
		/// 
		/// </summary>
		/// <param name="aliasQuery"></param>
		/// <param name="targetQuery"></param>
		/// <param name="action"></param>
		/// <returns>querystring with a '?' no question mark is returned if there is not values</returns>
		public static string QueryAction(string aliasQuery, string targetQuery, EkEnumeration.QueryStringActionType action)
		{
			char[] delimitedChar = new char[] { '?' };
			string returnQuery = string.Empty;  
			string aq = string.Empty;
			string tq = string.Empty;
			
			// Any leading '?' is removed so both queries can be combined; the result always gets a
			// single '?' added at the end.
			aq = aliasQuery.TrimStart(delimitedChar);
			tq = targetQuery.TrimStart(delimitedChar);

			//None, do not use the query string from Alias
			if (action == EkEnumeration.QueryStringActionType.None)
			{
				returnQuery = tq;
			}

			//Append , Apend to the target path
			if (action == EkEnumeration.QueryStringActionType.Append)
			{
				// Always inserts '&', even when one side is empty. For example, target "a=1" and
				// empty alias give "a=1&".
				returnQuery = tq + "&" + aq;
			}

			//Override, create a new target path and insert the incoming path
			if (action == EkEnumeration.QueryStringActionType.Override)
				{
				returnQuery = aq;
			}
			//Merge where the incoming query will override the target path, unless they are not in the incoming
			if (action == EkEnumeration.QueryStringActionType.Merge)
			{
				// Alias values take priority. Target keys are added only when the alias query
				// lacks them. For example, target "a=1&b=2" and alias "a=9" give "a=9&b=2".
				NameValueCollection nvTarget = System.Web.HttpUtility.ParseQueryString(tq);	
				NameValueCollection nvAlias = System.Web.HttpUtility.ParseQueryString(aq);
                
				foreach(string s in nvTarget.AllKeys)
				{
                    if (Array.IndexOf(nvAlias.AllKeys, s) < 0)
                    {
                        nvAlias.Add(s, nvTarget[s]);
                    }
				}
				returnQuery = nvAlias.ToString();
			}
			// Always prefixes '?', even when the combined query is empty, despite what the summary
			// says.
			returnQuery = "?" + returnQuery;
			return returnQuery;
		}

		public static EkEnumeration.QueryStringActionType GetQueryStringType(int QueryStringType)
		{
            // Stored codes: 1 is Override, 2 is Append, 3 is Merge. Any other number is None. Must
            // stay the inverse of the overload below.
            switch (QueryStringType)
			{
               
                case 1:
					return EkEnumeration.QueryStringActionType.Override;
                case 2:
					return EkEnumeration.QueryStringActionType.Append;
                case 3:
					return EkEnumeration.QueryStringActionType.Merge;
				default:
					return EkEnumeration.QueryStringActionType.None;
			}
			
		}
		public static int GetQueryStringType(EkEnumeration.QueryStringActionType QueryStringType)
		{
			switch (QueryStringType)
			{
                
				case EkEnumeration.QueryStringActionType.Override:
					return 1;
				case EkEnumeration.QueryStringActionType.Append:
					return 2;
				case EkEnumeration.QueryStringActionType.Merge:
					return 3;
				default:
					return 0;
			}
		}
		#endregion
		#region Properties
        /// <summary>
        /// Gets the database connection string.
        /// </summary>
        /// <value>The get connection string.</value>
        public static string GetConnectionString
        {
            get
            {
                return _connectionString;
            }
        }
        
        /// <summary>
        /// Gets site path if one is defined in appSetting coded for NEt 2.0
        /// </summary>
        /// <value>The get site path.</value>
        public static string GetSitePath
        {
            get
            {
                return _sitePath;
            }
        }
		#endregion

		#region Character checker

		public static bool IsValidExtension(string extensionString)
		{
			bool retVal = true;
			char[] Comma = { ',' };
			char[] Period = { '.' };

			//change this if the disallouwed string changes.
			string disAllowedString = @"\<> :|?'.";
		
			char[] disAllowdCharArray = disAllowedString.ToCharArray();

			// For example, "aspx,.htm" passes and "as px" fails because of the space.
			string[] extList = extensionString.Split(Comma);
            
			foreach(string ext in extList)
            {
                string testExt = ext.TrimStart(Period);
                if (testExt.IndexOfAny(disAllowdCharArray) > -1)
                {
                    retVal = false;
                    break;
                }
            }
			return retVal;
		}

		/// <summary>
		/// Append a querystring value to a url with correct beginning delimitor
		/// </summary>
		/// <param name="target"></param>
		/// <param name="queryString"></param>
		/// <param name="queryStringValue"></param>
		/// <returns></returns>
		public static string AppendQueryString(string target, string queryString,string queryStringValue)
		{
			string QS = string.Empty;
            char[] gDelimter = new char[] { ',' };
			//get the first value
			string[] qsArr;
            // Only the first comma-separated value is used. For example, value "5,6" appends
            // "id=5".
            qsArr = queryStringValue.Split(gDelimter);
            QS = queryString + "=" + qsArr[0];
			int i = target.IndexOf('?');
			// Uses '?' when the target has no query yet, otherwise '&'. The value is not
			// URL-encoded.
			if (i == -1)
			{
				QS = "?" + QS;
			}
			else if (i >= 0)
			{
				QS = "&" + QS;
			}
            return target + QS;
		}
		#endregion


        #region Tracing and log messages
        /// <summary>
        /// Write out a trace message to the log if enable is set. The log will not be created if it doesn't exists
        /// </summary>
        /// <param name="message"></param>
        public static void WriteToTrace(string message)
        {
            // Writes are skipped entirely when tracing is off in the URL aliasing settings.
            if (UrlAliasSettingsBL.EnabledTracing)
            {
                Log.WriteMessage(message, "UrlAliasTrace");
            }
        }
		
		public static void WriteToLog(string message)
		{
			// Also gated by the tracing setting, so log messages are dropped when tracing is off.
			if (UrlAliasSettingsBL.EnabledTracing)
			{
				Log.WriteMessage(message, "UrlAliasLog");
			}
		}

        #endregion

        #region Structs
        public struct QuickLink
        {
            public string Path;
            public string Query;
            public string FullLink;

            public QuickLink(string partialUrl)
            {
                FullLink = partialUrl;
                Path = partialUrl;
                Query = string.Empty;
                
                // Splits at the first '?'; Query keeps the '?'. For example, "a/b.aspx?x=1" gives
                // Path "a/b.aspx" and Query "?x=1".
                int i = partialUrl.IndexOf('?');
                if (i > -1)
                {
                    Path = partialUrl.Substring(0, i);
                    Query = partialUrl.Substring(i);
                }
            }
        }
        #endregion

		#region String delimit rule changers
		/// <summary>
		/// Validate a string to check for Auto Alias Character seperator.
		/// </summary>
		/// <param name="charSeperator"></param>
		/// <returns></returns>
		public static bool IsValidAutoAliasSeperator(string charSeperator)
		{
			bool retVal = true;

			char[] delimteChar = {'~'};

			// The trailing '~' yields an empty entry, so an empty separator is rejected too. The
			// whole string is compared, so multi-character separators pass unless they match an
			// entry exactly.
			string[] invalidSeperatorList = "[~,~\\~<~>~ ~:~|~?~'~]~#~*~&~%~/~.~".Split(delimteChar);
			
			foreach(string s in invalidSeperatorList)
			{
				if (charSeperator.Equals(s))
				{
					retVal = false;
					break;
				}
			}
            
            return retVal;

		}
		#endregion

		#region Jallavik Specific checkers

		/// <summary>
		/// Check to see if a word is an dos resevered string value, NUL,AUX,COM,CON,LPT1-3,PRN}
		/// </summary>
		/// <param name="s"></param>
		/// <returns></returns>
		public static bool IsDosReservedWord(string wordtocheck)
		{
			bool RetVal = false;
            // Entries are compared with trailing dots removed. Range-style entries such as
            // "COM1-4" match only that literal text, not COM1 to COM4.
            string DosWords = @"NUL.,AUX.,CON.,COM1-4.,LPT1-3.,PRN.";

            char[] delimter = new char[] { ',' };
            // Both sides are lower-cased, so the match ignores case. A configured list replaces
            // the built-in one entirely.
            string ucWord = wordtocheck.ToLower();

            if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_InvalidAliasWords"]))
            {
                DosWords = ConfigurationManager.AppSettings["ek_InvalidAliasWords"];
            }
                
            DosWords = DosWords.ToLower();
            string[] DosWordArray = DosWords.Split(delimter);

            foreach (string dosWord in DosWordArray)
            {
                if (ucWord == dosWord.TrimEnd(new char[] { '.' }))
                {
                    RetVal = true;
                    break;
                }
            }

			return RetVal;
		}

		/// <summary>
		/// Check to see the use of invalid characters
		/// </summary>
		/// <param name="word"></param>
		/// <returns>Return true is invalid characters detected</returns>
		public static bool HasInvalidCharacters(string word)
		{
			bool retVal = false;

			char[] delimteChar = { '~' };

			// Substring test for each listed character. The apostrophe and space are included, so
			// "my page" is invalid.
			string[] invalidWords = InvalidCharacters(true).Split(delimteChar);

			foreach (string s in invalidWords)
			{
				if (word.Contains(s))
				{
					retVal = true;
					break;
				}
			}
			
			return retVal;
		}

		#endregion
        #endregion
    }
}
