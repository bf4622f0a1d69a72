/*
 * A WCF service contract that moves a localizable object, identified by its type, id and language,
 * between translation states and reads those states back. Four of the marking operations return a
 * long, and three return nothing. The state queries also come in two overloads, the second of
 * which reports the source language and date as well.
 */
namespace Jallavik.Cms.BusinessObjects.Localization
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;

    using Jallavik.Cms.Localization;

    /// <summary>
    /// Defines methods for tracking the translation state of localizable objects.
    /// </summary>
    [ServiceContract]
    public interface ILocalizationObject : ICmsObject
    {
        [OperationContract(Action = "MarkReadyForTranslation")]
        long MarkReadyForTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage);
        [OperationContract(Action = "MarkNotReadyForTranslation")]
        long MarkNotReadyForTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage);
        [OperationContract(Action = "MarkDoNotTranslate")]
        long MarkDoNotTranslate(LocalizableCmsObjectType objectType, long objectId, int objectLanguage);
        /// <summary>
        /// Takes a target and a source language instead of a single object language. Its
        /// three-argument overload is published as MarkNeedsTranslation2 and returns nothing.
        /// </summary>
        [OperationContract(Action = "MarkNeedsTranslation")]
        long MarkNeedsTranslation(LocalizableCmsObjectType objectType, long objectId, int targetLanguage, int sourceLanguage);
        [OperationContract(Name = "MarkNeedsTranslation2")]
        void MarkNeedsTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage);
        [OperationContract(Action = "MarkOutForTranslation")]
        void MarkOutForTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage);
        [OperationContract(Action = "MarkTranslated")]
        void MarkTranslated(LocalizableCmsObjectType objectType, long objectId, int objectLanguage);
        [OperationContract(Action = "GetLocalizationObjectList")]
        List<LocalizationObjectData> GetLocalizationObjectList(LocalizableCmsObjectType objectType, long objectId, int objectLanguage);
        [OperationContract(Action = "GetObjectLanguages")]
        List<int> GetObjectLanguages(LocalizableCmsObjectType objectType, long objectId);
        [OperationContract(Action = "GetContentLocalizationState")]
        LocalizationState GetContentLocalizationState(long contentId, ContentData contentData);
        /// <summary>
        /// Published as GetContentLocalizationState2. Besides the state, it returns the source
        /// language and the source's modification date through out parameters, which WCF sends back
        /// in the reply.
        /// </summary>
        [OperationContract(Name = "GetContentLocalizationState2")]
        LocalizationState GetContentLocalizationState(long contentId, ContentData contentData, out int sourceLanguage, out DateTime sourceDateModified);
        /// <summary>
        /// Delete takes only an id, with no object type or language.
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(long id);
    }
}
