using System.Collections.Generic;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    /// <summary>
    /// Handles all business rules for LocaleContents.
    /// </summary>
    public class LocaleContent : Jallavik.Cms.CmsBusinessObject, ILocaleContent
    {
        private Jallavik.Cms.DataIO.LocaleContentDal dalInstance;

        public LocaleContent(Jallavik.Cms.Common.EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Kept private so callers must supply request information, which the data access layer
        /// needs.
        /// </summary>
        private LocaleContent() { }

        private Jallavik.Cms.DataIO.LocaleContentDal Dal
        {
            get
            {
                // The data access object is created on first use and then reused, so a
                // LocaleContent that never touches storage never builds one; it takes the request
                // information held at that moment.
                return this.dalInstance ?? (this.dalInstance = new Jallavik.Cms.DataIO.LocaleContentDal(this.RequestInformation));
            }
        }

        /// <summary>
        /// Get content's fallback locales
        /// </summary>
        public List<int> GetContentFallbackLocales(long contentId)
        {
            Log.WriteStartMethod();
            // The end of the method is logged in finally so every start entry gets a matching end,
            // even when the data access call throws; the exception itself still reaches the
            // caller.
            try
            {
                return Dal.GetContentFallbackLocales(contentId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Set content's fallback locales
        /// </summary>
        /// <param name="id">Content Id</param>
        /// <param name="locales">Content fallback locale(s).</param>
        public void SetContentFallbackLocales(long id, List<int> locales)
        {
            Log.WriteStartMethod();
            try
            {
                // The id and list are handed on unchanged; this class applies no check for a null
                // or empty list or for duplicate locales.
                Dal.SetContentFallbackLocales(id, locales);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Determines if content is using other available fallback locales
        /// </summary>
        /// <param name="id">Content Id</param>
        /// <returns>True if it's using other locales; Otherwise, return false.</returns>
        public bool IsContentUsingFallbackLocales(long id)
        {
            Log.WriteStartMethod();
            try
            {
                return Dal.IsContentUsingFallbackLocales(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Disable content fallback locales
        /// </summary>
        /// <param name="id">Content id</param>
        public void DisableContentFallbackLocales(long id)
        {
            Log.WriteStartMethod();
            try
            {
                Dal.DisableContentFallbackLocales(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
    }
}
