using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Localization;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    /// <summary>
    /// Locale Taxonomy BO
    /// </summary>
    public class LocaleTaxonomy : CmsBusinessObject
    {
        /// <summary>
        /// Initialize a new instance of the Jallavik.Cms.BusinessObjects.LocaleTaxonomy class
        /// </summary>
        /// <param name="requestInformation">Jallavik.Cms.Common.EkRequestInformation Object</param>
        public LocaleTaxonomy(EkRequestInformation requestInformation) : base(requestInformation) { }
        /// <summary>
        /// The parameterless constructor is private, so outside callers must supply request
        /// information to build this object.
        /// </summary>
        private LocaleTaxonomy() { }

        private Jallavik.Cms.DataIO.LocaleTaxonomyDal dalInstance;
        /// <summary>
        /// Created on first use and reused for the object's lifetime, so every call on one instance
        /// shares a single data-access object bound to the request information.
        /// </summary>
        private Jallavik.Cms.DataIO.LocaleTaxonomyDal Dal
        {
            get
            {
                return dalInstance ?? (dalInstance = new LocaleTaxonomyDal(RequestInformation));
            }
        }

        /// <summary>
        /// Returns a list of LocalizableItems that taggable to a given locale
        /// </summary>
        /// <param name="taxonomyId">long</param>
        /// <param name="languageId">int</param>
        /// <param name="taxonomyRecursive">bool</param>
        /// <returns>List<Jallavik.Cms.Localization.LocalizableItem></returns>
        public List<Jallavik.Cms.Localization.LocalizableItem> GetList(long taxonomyId, int languageId, bool taxonomyRecursive)
        {
            // Start and end are logged in a try/finally so the end entry is written even when the
            // data call throws; the exception still propagates.
            Log.WriteStartMethod();
            try
            {
                return Dal.GetList(taxonomyId, languageId, taxonomyRecursive);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns a list of Locale (IDs) associate to given taxonomy
        /// </summary>
        /// <param name="taxonomyId">long</param>
        /// <param name="languageId">int</param>
        /// <returns>List<int></returns>
        public List<int> GetLocaleIdList(long taxonomyId, int languageId)
        {
            Log.WriteStartMethod();
            try
            {
                return Dal.GetLocaleIdList(taxonomyId, languageId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns a list of Locale (IDs) associate to given taxonomy with recursive option
        /// </summary>
        /// <param name="taxonomyId">long</param>
        /// <param name="languageId">int</param>
        /// <param name="taxonomyRecursive">bool</param>
        /// <returns>List<int></returns>
        public List<int> GetLocaleIdList(long taxonomyId, int languageId, bool taxonomyRecursive)
        {
            Log.WriteStartMethod();
            try
            {
                // Same as the two-argument overload, but lets the caller choose whether child
                // taxonomy nodes are included.
                return Dal.GetLocaleIdList(taxonomyId, languageId, taxonomyRecursive);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns a list of Locale (IDs) associated to given folder in a specified language
        /// </summary>
        /// <param name="folderId"></param>
        /// <param name="languageId"></param>
        /// <returns>List<int></returns>
        public List<int> GetLocaleIdListForFolder(long folderId, int languageId)
        {
            Log.WriteStartMethod();
            try
            {
                // Looks up locales for a folder rather than a taxonomy; the data layer does the
                // filtering by language.
                return Dal.GetLocaleIdListForFolder(folderId, languageId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

    }
}
