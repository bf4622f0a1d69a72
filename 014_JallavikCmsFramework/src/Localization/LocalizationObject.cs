/*
 * Tracks translation state for localizable CMS objects by forwarding each call to an
 * ILocalizationObject. That service is created from RequestInformation on first use and then
 * cached. Most calls identify a target by object type, object id and a language. The Mark methods
 * set a translation status and return either a long or nothing, depending on the overload. Every
 * call is wrapped in the same try/catch that logs through EkException.LogException and rethrows
 * the original exception.
 */
using System;
using System.Collections.Generic;

using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.Framework.Localization
{
    /// <summary>
    /// Obsolete and hidden from editor completion; the attribute message names the replacement
    /// type.
    /// </summary>
    [System.Obsolete("Use Jallavik.Cms.Framework.Settings.LocalizationObjectManager"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class LocalizationObject : CmsApi<LocalizationObject>
    {
        /// <summary>
        /// Localization object service
        /// </summary>
        private ILocalizationObject service;

        #region Constructors

        public LocalizationObject()
        {
        }


        public LocalizationObject(EkEnumeration.ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public

        #region Properties

        /// <summary>
        /// Gets the localization object service.
        /// </summary>
        protected ILocalizationObject Service
        {
            get
            {
                // ObjectFactory runs only on the first access; every later method call reuses the
                // same service.
                if (this.service == null)
                {
                    this.service = ObjectFactory.GetLocalizationObject(this.RequestInformation);
                }

                return this.service;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Short overload that returns only the state; the overload below also reports the source
        /// language and its modified date.
        /// </summary>
        public LocalizationState GetContentLocalizationState(long contentId, ContentData contentData)
        {
            try
            {
                return Service.GetContentLocalizationState(contentId, contentData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
           
        }
        /// <summary>
        /// Both out values are assigned by the forwarded service call. If that call throws, the
        /// exception is logged and rethrown, and the caller never sees the out values.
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
        /// <summary>
        /// Lists localization records for one object in one language, as returned by the service.
        /// </summary>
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
        /// <summary>
        /// Returns the language ids the service reports for the object, keyed by type and id only.
        /// </summary>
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
        /// Takes the source language, unlike the Not Ready and Do Not Translate calls below, which
        /// take the object's own language; the long result is passed back unchanged.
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
        /// <summary>
        /// Same argument shape as MarkDoNotTranslate below; each returns the service's long result
        /// as is.
        /// </summary>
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
        /// This overload takes separate target and source languages and returns a long. The
        /// three-argument overload below returns nothing.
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
        /// Three-argument form with a single language and no return value; it uses the same
        /// log-and-rethrow wrapper.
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
        /// MarkOutForTranslation and MarkTranslated share this argument shape and return nothing.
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
        /// Deletes by a single record id, unlike the Mark calls, which take type, object id and
        /// language.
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
        #endregion

        #endregion
    }
}
