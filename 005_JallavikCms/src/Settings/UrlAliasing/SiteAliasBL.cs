/*
 * Builds filter strings for site alias lookups and checks alias lists before saving, handing all
 * database work to a SiteAliasDal created in the constructor. Save validates first, then replaces
 * the site's whole alias set, and turns a duplicate-key database error into a readable message.
 */
namespace Jallavik.Cms.Settings.UrlAliasing
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using Jallavik.Cms.Common;

    internal class SiteAliasBL
    {
        private EkRequestInformation _RequestInfo;
        private SiteAliasDal _SiteAliasDatalayer;

        public SiteAliasBL(EkRequestInformation requestInformation)
        {
            this._RequestInfo = requestInformation;
            // ValidateRI takes the field by reference and so may replace it; the data layer is
            // built only after this so that it receives the validated request info.
            EkRequestInformation.ValidateRI(ref this._RequestInfo);
            this.CreateRWinstance();
        }

        public List<SiteAliasData> GetList(PagingInfo paging, long siteId)
        {
            string where = string.Empty;
            where = "SiteId = " + siteId.ToString();
            return this._SiteAliasDatalayer.Fetch(paging, where);
        }
        public List<SiteAliasData> GetList(PagingInfo paging, string siteName)
        {
            string where = string.Empty;
            where = "SiteName = '" + (siteName ?? string.Empty).Replace("'", "''") + "'";
            return this._SiteAliasDatalayer.Fetch(paging, where);
        }
        public List<SiteAliasData> GetList()
        {
            PagingInfo paging = new PagingInfo();
            string where = string.Empty;
            return this._SiteAliasDatalayer.Fetch(paging, where);
        }

        public void Save(long siteId, List<string> siteAliases)
        {
            try
            {
                this.ValidateData(siteId, siteAliases);
                this._SiteAliasDatalayer.SaveRecord(siteId, siteAliases);
            }
            catch (SqlException e)
            {
               
                // 2627 is SQL Server's unique or primary key violation number; any other
                // SqlException is rethrown unchanged, and non-SQL exceptions such as the
                // DataException from validation pass through untouched.
                if (e.Number == 2627)
                {//sql code for alias exists already
                    throw new Exception("There is already an alias with this name.");
                }
                else
                {
                    throw;
                }
            }
           
        }
        private void CreateRWinstance()
        {
            this._SiteAliasDatalayer = new SiteAliasDal(this._RequestInfo);
        }

        private void ValidateData(long siteId, List<string> siteAliases)
        {
            // A site id with no row in SiteView is rejected before any alias is checked, so
            // nothing is deleted for an unknown site; an empty alias list passes these checks.
            if (this._SiteAliasDatalayer.GetSite(siteId).Count == 0)
            {
                throw new DataException("The Site Id is not valid.");
            }
            foreach (string aliasname in siteAliases)
            {
                if (string.IsNullOrEmpty(aliasname))
                {
                    throw new DataException("Alias name must have at least one character.");
                }
                if (aliasname.EndsWith("/"))
                {
                    throw new DataException("The site alias cannot end with a '/' slash.");
                }
                if (aliasname.EndsWith(@"\"))
                {
                    throw new DataException(@"The site alias cannot end with a '\' slash.");
                }
            }
        }
    }
}
