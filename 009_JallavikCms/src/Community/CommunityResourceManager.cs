/*
 * Supplies localized community strings. It builds an EkRequestInformation from only a user culture
 * and a physical application path and hands it to a lazily created EkMessageHelper, which looks up
 * text by resource key.
 */
using Jallavik.Cms.Common;
using System.Resources;
using Jallavik.Cms.Content;
using Jallavik.Cms.Site;


namespace Jallavik.Cms.Community
{
    // Handles community resources.
    internal class CommunityResourceManager
    {
        private Jallavik.Cms.Common.EkMessageHelper _ekMessageHelper = null;
        private string _userCulture = null;
        private string _physicalAppPath = null;
        private EkRequestInformation _ekRequestInformation = null;

        public CommunityResourceManager(int userCulture, string physicalAppPath)
        {
            this.Initialize(userCulture, physicalAppPath);
        }

        /// <summary>
        /// The culture and path are written into the request information before any message helper
        /// exists. The helper is built later from this same object, so lookups use these values.
        /// </summary>
        private void Initialize(int userCulture, string physicalAppPath)
        {
            if (_ekRequestInformation == null)
                _ekRequestInformation = new EkRequestInformation();
            _ekRequestInformation.UserCulture = userCulture;
            _ekRequestInformation.PhysicalAppPath = physicalAppPath;
        }

        /// <summary>
        /// The message helper is created on first access and cached, so every lookup through this
        /// instance shares one helper.
        /// </summary>
        internal EkMessageHelper JallavikResourceManager
        {
            get
            {

                if (_ekMessageHelper == null)
                    _ekMessageHelper = new EkMessageHelper(_ekRequestInformation);

                return _ekMessageHelper;
            }
        }


        #region Public Properties

        internal string MessageBoard_NullMessageText
        {
            get
            {
                // The text comes from the resource key "MessageBoard_NullMessageText" in the
                // culture given to the constructor.
                return JallavikResourceManager.GetMessage("MessageBoard_NullMessageText");
            }
        }

        #endregion
    }
}
