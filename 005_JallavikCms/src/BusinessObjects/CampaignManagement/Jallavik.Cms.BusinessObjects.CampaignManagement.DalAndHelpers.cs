/*
 * Declares contracts for campaign management storage and helpers: landing page records, mapping a
 * Guid customer id to a user, manifest lists and page screenshots. No behavior is defined here, so
 * implementations decide it.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Xml.Serialization;
using Jallavik.Cms.CampaignManagement;
using Jallavik.Cms.Contracts.CampaignManagement;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement {
    public interface ILandingPageDal

    {
        void Delete(long id);
        void Upsert(LandingPageData landingPageData);
        List<LandingPageData> GetList(LandingPageCriteria criteria, bool isPreviewMode = false);
    }

    public interface IETAuthenticator

    {
        bool ForceLogin(string userName);
        void SaveCustomerId(ExactTargetData exactTargetData);
        /// <summary>
        /// Unlike the lookup in IExactTargetDAL, which yields only a long user id, this returns the
        /// full user data.
        /// </summary>
        UserData GetUserByCustomerId(Guid customerId);
    }

    public interface IExactTargetDAL

    {
        void SaveCustomerId(ExactTargetData exactTargetData);
        long GetUserIdByCustomerId(Guid customerId);
    }

    public interface IManifestDal

    {
        List<ManifestData> GetList();
        List<ManifestData> GetResultPageList();
    }

    public interface IScreenShotGenerator

    {
        string GetCTAScreenshot(long ctaId, int langId, HttpRequest request = null);
        /// <summary>
        /// By default the browser is 800 high by 600 wide, both thumbnail sizes are 0 and the
        /// resource prefix is added.
        /// </summary>
        string GetScreenshotOfUrlAsBase64String(string url, int browserHeight = 800, int browserWidth = 600,
            int thumbNailHeight = 0, int thumbNailWidth = 0, bool addResourcePrefix = true);
    }
}
