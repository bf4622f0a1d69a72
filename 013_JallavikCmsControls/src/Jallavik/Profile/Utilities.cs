/*
 * Wraps ContentAPI calls for moving taxonomy items, renaming a taxonomy and expiring both profile
 * cookies. Each instance creates its own ContentAPI.
 */
using Jallavik.Cms;
using Jallavik.Cms.Common;
using System;
using System.Web;

namespace Jallavik.Profile
{
    public class Utilities
    {
        private ContentAPI contentApi;

        public Utilities()
        {
            this.contentApi = new ContentAPI();
        }
        public void MoveTaxonomyItem(MoveTaxonomyItemData data)
        {
            this.contentApi.EkContentRef.MoveTaxonomyItem(data.OldTaxonomyNodeId, data.NewTaxonomyNodeId, 0, data.ItemId, data.ItemLanguageId, data.ItemType);
        }

        public void MoveTaxonomyItemWithPermission(MoveTaxonomyItemWithPermissionData data)
        {
            // Unlinks and relinks the taxonomy item first, then moves the document into
            // NewFolderId for the profile. The document move uses the API's current content
            // language, not ItemLanguageId.
            this.contentApi.EkContentRef.MoveTaxonomyItem(data.OldTaxonomyNodeId, data.NewTaxonomyNodeId, 0, data.ItemId, data.ItemLanguageId, data.ItemType);
            this.contentApi.EkContentRef.MoveContentCommunityDocument(data.ItemId, this.contentApi.ContentLanguage, data.NewFolderId, data.ProfileId, data.Type);
        }

        /// <summary>
        /// Reads the taxonomy one level deep without items or counts, renames it and saves it. It
        /// then reads again so the returned data reflects the update.
        /// </summary>
        public TaxonomyData UpdateTaxonomyData(TaxonomyRequest taxonomyRequest, string newName)
        {
            taxonomyRequest.IncludeItems = false;
            taxonomyRequest.ReadCount = false;
            taxonomyRequest.Depth = 1;
            TaxonomyData updateTaxonomyData = this.contentApi.EkContentRef.ReadTaxonomy(ref taxonomyRequest);
            updateTaxonomyData.Name = newName;
            this.contentApi.UpdateTaxonomy(updateTaxonomyData);
            //Please pass TaxonomyRequest to clear the cache and ref will also be updated.
            updateTaxonomyData = this.contentApi.EkContentRef.ReadTaxonomy(ref taxonomyRequest);
            return updateTaxonomyData;
        }

        /// <summary>
        /// Both cookie names follow ProfileBase's format for the logged-in user. An expiry of now
        /// makes the browser drop them. ASP.NET's Response.Cookies.Get creates a cookie of that
        /// name if none is present, so both are expired even when not written earlier in this
        /// response.
        /// </summary>
        public void ExpireCookieByForce()
        {

            HttpCookie myUserProfileCookie = HttpContext.Current.Response.Cookies.Get("Jallavik.Profile.User.UserId." + this.contentApi.UserId.ToString());
            myUserProfileCookie.Expires = DateTime.UtcNow;
            HttpContext.Current.Response.Cookies.Add(myUserProfileCookie);

            HttpCookie myGroupProfileCookie = HttpContext.Current.Response.Cookies.Get("Jallavik.Profile.Group.UserId." + this.contentApi.UserId.ToString());
            myGroupProfileCookie.Expires = DateTime.UtcNow;
            HttpContext.Current.Response.Cookies.Add(myGroupProfileCookie);
        }
    }
}
