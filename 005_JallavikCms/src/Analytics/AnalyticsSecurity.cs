/*
 * Gates the analytics feature on two checks: the license must enable the analytics viewer feature,
 * and the current user must hold the analytics viewer role or the admin permission. Guard throws a
 * localized message on the first check that fails, while Enabled reports both checks as one bool.
 */
namespace Jallavik.Cms.Analytics
{
    using System;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO.LicenseManager;
    using Jallavik.Cms.User;
    
    public class AnalyticsSecurity
    {
        public static void Guard(EkRequestInformation RequestInfo)
        {
            // The license is tested before the role, so an unlicensed site shows the locked
            // message even to real viewers.
            if (!IsLicenseValid(RequestInfo))
            {
                throw new Exception(new EkMessageHelper(RequestInfo).GetMessage("feature locked error"));
            }

            if (!IsAnalyticsViewer(RequestInfo))
            {
                throw new Exception(new EkMessageHelper(RequestInfo).GetMessage("err not role analytics-viewer"));    
            }
        }

        public static bool Enabled(EkRequestInformation RequestInfo)
        {
            return IsAnalyticsViewer(RequestInfo) && IsLicenseValid(RequestInfo);
        }

        protected static bool IsAnalyticsViewer(EkRequestInformation RequestInfo)
        {
            EkUser eku = new EkUser(RequestInfo); 
            return eku.IsARoleMember((long)EkEnumeration.CmsRoleIds.IsAnalyticsViewer, RequestInfo.UserId, false) || eku.IsAllowed(RequestInfo.UserId, 0, "users", "IsAdmin", RequestInfo.UserId);
        }

        protected static bool IsLicenseValid(EkRequestInformation requestInfo)
        {
            return LicenseManager.IsFeatureEnable(requestInfo, Feature.AnalyticsViewer);
        }
    }
}
