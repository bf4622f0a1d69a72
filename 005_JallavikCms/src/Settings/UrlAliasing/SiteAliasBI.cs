/*
 * Exposes site alias listing and saving by forwarding every call to one SiteAliasBL, which
 * validates input and does the database work. That worker is created lazily on first use, so it
 * keeps whatever RequestInformation is set at that moment for the life of this object.
 */
namespace Jallavik.Cms.Settings.UrlAliasing
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Summary description for SiteAliasingManager.
    /// </summary>
    public class SiteAliasBI : ISiteAliasManager, ICmsObject
    {
        private SiteAliasBL _SiteAliasBL;
        public EkRequestInformation RequestInformation { get; set; }
        private SiteAliasBI() { }
        public SiteAliasBI(EkRequestInformation requestInformation)
        {
            this.RequestInformation = requestInformation;
        }

        /// <summary>
        /// Builds the worker once and then reuses it, so setting RequestInformation after the first
        /// call has no effect on it.
        /// </summary>
        private SiteAliasBL GetInstance
        {
            get
            {
                if (this._SiteAliasBL == null)
                {
                    this._SiteAliasBL = new SiteAliasBL(this.RequestInformation);
                }

                return this._SiteAliasBL;
            }
        }
        
        public List<SiteAliasData> GetList(PagingInfo paging, long siteId)
        {
            return this.GetInstance.GetList(paging, siteId);
        }

        public List<SiteAliasData> GetList(PagingInfo paging, string siteDomainName)
        {
            return this.GetInstance.GetList(paging, siteDomainName);
        }

        public void Save(long siteId, List<string> siteAliasList)
        {
            this.GetInstance.Save(siteId, siteAliasList);
        }

    }
}
