/*
 * Forwards ILocalizationObject calls to the LocalizationObjectService.svc endpoint through the
 * inherited ServiceInstance. Most methods take an object type, object id and language and either
 * set a translation mark or read localization data. Each method wraps one service call in try and
 * calls CloseService in finally, so the close runs whether the call returns or throws. Some Mark
 * methods return a long from the service and others return nothing. The out-parameter overload
 * fills its outputs straight from the service call.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class LocalizationObjectServiceClient : ServiceClient<ILocalizationObject>, ILocalizationObject
    {
        /// <summary>
        /// Empty constructor.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public LocalizationObjectServiceClient()
            : base("LocalizationObjectService.svc")
        {
        }
        /// <summary>
        /// Targets the same endpoint as the parameterless constructor and also passes the
        /// authentication token.
        /// </summary>
        public LocalizationObjectServiceClient(string authenticationToken)
            : base("LocalizationObjectService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// The long returned is the service's value, passed back unchanged; the three Mark methods
        /// that return long differ only in the service method they call.
        /// </summary>
        public long MarkReadyForTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                return ServiceInstance.MarkReadyForTranslation(objectType, objectId, objectLanguage);
            }
            finally
            {
                CloseService();
            }
        }

        public long MarkNotReadyForTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                return ServiceInstance.MarkNotReadyForTranslation(objectType, objectId, objectLanguage);
            }
            finally
            {
                CloseService();
            }
        }

        public long MarkDoNotTranslate(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                return ServiceInstance.MarkDoNotTranslate(objectType, objectId, objectLanguage);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Overload with separate target and source languages that returns a long; the
        /// three-argument overload below returns nothing.
        /// </summary>
        public long MarkNeedsTranslation(LocalizableCmsObjectType objectType, long objectId, int targetLanguage, int sourceLanguage)
        {
            try
            {
                return ServiceInstance.MarkNeedsTranslation(objectType, objectId, targetLanguage, sourceLanguage);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Same mark as the overload above, with only one language and no result passed back.
        /// </summary>
        public void MarkNeedsTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                ServiceInstance.MarkNeedsTranslation(objectType, objectId, objectLanguage);
            }
            finally
            {
                CloseService();
            }
        }

        public void MarkOutForTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                ServiceInstance.MarkOutForTranslation(objectType, objectId, objectLanguage);
            }
            finally
            {
                CloseService();
            }
        }

        public void MarkTranslated(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                ServiceInstance.MarkTranslated(objectType, objectId, objectLanguage);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Returns the service's list for one object and language, with no filtering in this
        /// client.
        /// </summary>
        public List<LocalizationObjectData> GetLocalizationObjectList(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            try
            {
                return ServiceInstance.GetLocalizationObjectList(objectType, objectId, objectLanguage);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Returns the language ids the service reports for an object, for all its languages rather
        /// than one.
        /// </summary>
        public List<int> GetObjectLanguages(LocalizableCmsObjectType objectType, long objectId)
        {
            try
            {
                return ServiceInstance.GetObjectLanguages(objectType, objectId);
            }
            finally
            {
                CloseService();
            }
        }

        public LocalizationState GetContentLocalizationState(long contentId, ContentData contentData)
        {
            try
            {
                return ServiceInstance.GetContentLocalizationState(contentId, contentData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The out arguments are passed straight to the service call, so they hold the service's
        /// values only when it returns normally; on an exception the caller gets none, and
        /// CloseService still runs.
        /// </summary>
        public LocalizationState GetContentLocalizationState(long contentId, ContentData contentData, out int sourceLanguage, out DateTime sourceDateModified)
        {
            try
            {
                return ServiceInstance.GetContentLocalizationState(contentId, contentData, out sourceLanguage, out sourceDateModified);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Delete takes a single id instead of the type, id and language triple used by the other
        /// methods.
        /// </summary>
        public void Delete(long id)
        {
            try
            {
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit ICmsObject member backed by the inherited RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return RequestInformation;
            }
            set
            {
                RequestInformation = value;
            }
        }
    }
}
