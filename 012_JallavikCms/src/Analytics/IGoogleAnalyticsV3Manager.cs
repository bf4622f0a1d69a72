/*
 * Contract for reading an analytics manager's configured user account, profile id, key file path
 * and email address.
 */
using Jallavik.Cms.Common;
using System.ServiceModel;
using System.Web;


namespace Jallavik.Cms.Analytics
{
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public interface IGoogleAnalyticsV3Manager : ICmsObject
    {
        string GetUserAccount();
        int GetProfileId();
        string GetKeyFilePath();
        string GetEmailAddress();

    }
}
