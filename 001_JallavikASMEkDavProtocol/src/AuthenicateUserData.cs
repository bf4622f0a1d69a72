/*
 * Holds one user's identity values: user id, site id, unique id and user name.
 * GetAuthenicationInformation fills the first three from a cookie.
 */
namespace Jallavik.ASM.EkDavProtocol
{
    public class AuthenicateUserData
    {
        private long _userId;

        public long UserId
        {
            get { return _userId; }
            set { _userId = value; }
        }
        private string _siteId;

        public string SiteId
        {
            get { return _siteId; }
            set { _siteId = value; }
        }
        private int _uniqueId;

        public int UniqueId
        {
            get { return _uniqueId; }
            set { _uniqueId = value; }
        }
        private string _userName;

        public string UserName
        {
            get { return _userName; }
            set { _userName = value; }
        }

        /// <summary>
        /// The values -1 and empty string mark fields that are unset, and they remain when no login
        /// cookie is found.
        /// </summary>
        public AuthenicateUserData()
        {
            _userId = -1;
            _siteId = "";
            _uniqueId = -1;
            _userName = "";
        }
    }
}
