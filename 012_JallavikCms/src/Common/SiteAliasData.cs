/*
 * Pairs a site id and site name with an alias name for that site; it has only the parameterless
 * constructor, so every value comes through the setters.
 */
namespace Jallavik.Cms.Common
{
    using System;
    using Jallavik.Cms.Common;

    [Serializable()]
    public class SiteAliasData
    {

        #region Properties
        /// <summary>
        /// Initialized to 0 and empty strings, so a fresh instance never returns null until a
        /// setter stores one.
        /// </summary>
        long _SiteId = 0;
        string _SiteName = string.Empty;
        string _SiteAliasName = string.Empty;
        

        public long SiteId
        {
            get
            {
                return this._SiteId;
            }

            set
            {
                this._SiteId = value;
            }
        }

        public string SiteAliasName
        {
            get
            {
                return this._SiteAliasName;
            }

            set
            {
                this._SiteAliasName = value;
            }
        }

       
        public string SiteName
        {
            get
            {
                return this._SiteName;
            }

            set
            {
                this._SiteName = value;
            }
        }
        #endregion

        #region Core Members
        public SiteAliasData()
        {

        }
        #endregion
    }
}
