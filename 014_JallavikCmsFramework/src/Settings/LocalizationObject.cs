/*
 * Manager for the translation state of localizable CMS objects, built on CmsApi. On first use it
 * obtains an ILocalizationObject from ObjectFactory for the current RequestInformation and caches
 * it. Every member forwards to that service, logs any exception through EkException.LogException
 * and rethrows it. The Mark methods each set a translation state for an object in a given
 * language, identified by object type, object id and language. MarkNeedsTranslation has two
 * overloads: one with separate target and source languages that returns a long, and one with a
 * single language that returns nothing.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.Framework.Settings
{
    public class LocalizationObject : CmsApi<LocalizationObject>
    {
        private ILocalizationObject service;

        public LocalizationObject() {}
        public LocalizationObject(ApiAccessMode mode) : base(mode) {}

        protected ILocalizationObject Service
        {
            get
            {
                if (service == null)
                {
                    // The cached service keeps the RequestInformation seen on first access.
                    return service = ObjectFactory.GetLocalizationObject(RequestInformation);
                }
                return service;
            }
        }

        public LocalizationState GetContentLocalizationState(long contentId, ContentData contentData)
        {
            try
            {
                return Service.GetContentLocalizationState(contentId, contentData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw; keeps the original stack trace after logging.
                throw;
            }
        }

        /// <summary>
        /// The out arguments are handed straight to the service, so whatever it writes lands in the
        /// caller's variables. The local try/catch adds no values of its own.
        /// </summary>
        public LocalizationState GetContentLocalizationState(long contentId, ContentData contentData, out int sourceLanguage, out DateTime sourceDateModified)
        {
            try
            {
                return Service.GetContentLocalizationState(contentId, contentData, out sourceLanguage, out sourceDateModified);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<LocalizationObjectData> GetLocalizationObjectList(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                return Service.GetLocalizationObjectList(objectType, objectId, objectLanguage);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<int> GetObjectLanguages(LocalizableCmsObjectType objectType, long objectId)
        {
            try
            {
                return Service.GetObjectLanguages(objectType, objectId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The returned long comes from the service unchanged; the same holds for the other Mark
        /// methods that return a value.
        /// </summary>
        public long MarkReadyForTranslation(LocalizableCmsObjectType objectType, long objectId, int sourceLanguage)
        {
            try
            {
                return Service.MarkReadyForTranslation(objectType, objectId, sourceLanguage);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public long MarkNotReadyForTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                return Service.MarkNotReadyForTranslation(objectType, objectId, objectLanguage);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public long MarkDoNotTranslate(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                return Service.MarkDoNotTranslate(objectType, objectId, objectLanguage);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This overload takes the target and source languages separately and returns the service's
        /// long result.
        /// </summary>
        public long MarkNeedsTranslation(LocalizableCmsObjectType objectType, long objectId, int targetLanguage, int sourceLanguage)
        {
            try
            {
                return Service.MarkNeedsTranslation(objectType, objectId, targetLanguage, sourceLanguage);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This overload takes one language and returns nothing, so callers that need the long
        /// result must use the overload above.
        /// </summary>
        public void MarkNeedsTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                Service.MarkNeedsTranslation(objectType, objectId, objectLanguage);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Setting the out-for-translation and translated states follows the same forward, log and
        /// rethrow pattern, with no value returned.
        /// </summary>
        public void MarkOutForTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                Service.MarkOutForTranslation(objectType, objectId, objectLanguage);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void MarkTranslated(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                Service.MarkTranslated(objectType, objectId, objectLanguage);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes by a single long id through the service, with the same log-and-rethrow handling.
        /// </summary>
        public void Delete(long id)
        {
            try
            {
                Service.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

    }
}
