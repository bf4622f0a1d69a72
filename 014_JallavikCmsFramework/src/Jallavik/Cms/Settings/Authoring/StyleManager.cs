/*
 * Forwards each style call (add, update, delete, single lookup, list) to an IStyleManager obtained
 * from ObjectFactory. That service is created on the first call using this object's
 * RequestInformation, and RequestInformation is fetched from the request info provider if none was
 * assigned. Assign RequestInformation before the first style call. The service is cached after
 * that, so a later assignment only changes the property and never reaches the service already
 * built.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms;

namespace Jallavik.Cms.Settings.Authoring
{
    public class StyleManager : IStyleManager, Jallavik.Cms.ICmsObject
    {
        private IStyleManager serviceInstance;

        public StyleManager()
        {
        }

        private IStyleManager GetInstance
        {
            get
            {
                if (serviceInstance == null)
                {
                    serviceInstance = Jallavik.Cms.ObjectFactory.GetStyleManager(this.RequestInformation);
                }

                return serviceInstance;
            }
        }

        public StyleData Add(StyleData data)
        {
            return GetInstance.Add(data);
        }

        public StyleData Update(StyleData data)
        {
            return GetInstance.Update(data);
        }

        public void Delete(long StyleId)
        {
            GetInstance.Delete(StyleId);
        }

        public StyleData GetItem(long StyleId)
        {
            return GetInstance.GetItem(StyleId);
        }

        public List<StyleData> GetList(StyleCriteria criteria)
        {
            return GetInstance.GetList(criteria);
        }

        private EkRequestInformation _requestInformation;

        /// <summary>
        /// Gets or sets RequestInformation
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get
            {
                if (_requestInformation == null)
                {
                    // Falls back to the current request's information when no caller has set one.
                    // Assigning null makes the next read fetch it again.
                    _requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }

                return _requestInformation;
            }

            set
            {
                _requestInformation = value;
            }
        }
    }
}
