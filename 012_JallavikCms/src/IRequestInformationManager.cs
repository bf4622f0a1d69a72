/*
 * Declares reading the current EkRequestInformation and setting an authentication cookie from a
 * user, currency and language.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{

    #region IRequestInformationManager

    public interface IRequestInformationManager
    {
        EkRequestInformation GetRequestInformation();
        void SetAuthenticationCookie(UserData userInfo, EkRequestInformation requestInformation, long currencyId, int languageId);
    }

    #endregion
}
