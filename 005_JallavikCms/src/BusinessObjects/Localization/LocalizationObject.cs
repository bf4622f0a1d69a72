/*
 * Tracks the translation state of content and other localizable objects. It reads and writes
 * localization records through a lazily created data-access object and runs registered strategy
 * hooks around some state changes. Before most calls, a caller-supplied Content, Asset or
 * ContentMetadata type is replaced by one derived from the object's actual content type. Three
 * Mark methods ask strategies first, throw if one cancels, and notify strategies after writing;
 * the others write directly. GetContentLocalizationState turns the first stored record, or the
 * content's status when there is none, into a single LocalizationState, and strategies decide
 * whether ReadyForTranslation may be reported or offered.
 */
namespace Jallavik.Cms.BusinessObjects.Localization
{
    #region Using

    using System;
    using System.Collections.Generic;
    using System.Linq;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Localization;

    using LocalizableCmsObjectType = Jallavik.Cms.Localization.LocalizableCmsObjectType;
    #endregion Using

    public class LocalizationObject : CmsBusinessObject, ILocalizationObject
    {
        #region Constructors

        public LocalizationObject(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Private, so code outside the class cannot build an instance without request information.
        /// </summary>
        private LocalizationObject()
        {
        }
        #endregion Constructors

        #region Properties

        #region Dal

        /// <summary>
        /// Created on first use with this instance's RequestInformation and reused for every later
        /// call on the same instance.
        /// </summary>
        private DataIO.LocalizationObjectDal Dal
        {
            get
            {
                if (dal == null)
                {
                    // The assignment both caches the new object in the field and returns it.
                    return dal = new DataIO.LocalizationObjectDal(RequestInformation);
                }

                return dal;
            }
        }
        #endregion Dal
        #endregion Properties
        #region Operations

        /// <summary>
        /// Unlike the other operations, the type is not resolved here, so callers must pass the
        /// type the records are stored under; GetContentLocalizationState resolves it from the
        /// content data before calling this.
        /// </summary>
        public List<LocalizationObjectData> GetLocalizationObjectList(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                return Dal.GetLocalizationObjectList(objectType, objectId, objectLanguage);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Steps run in a fixed order: resolve the type, let strategies veto, write through the
        /// data layer, then notify strategies. The after-hooks run only when the write returns
        /// normally. The return value is whatever the data layer returns.
        /// </summary>
        public long MarkReadyForTranslation(LocalizableCmsObjectType objectType, long objectId, int sourceLanguage)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                // The type is resolved before the hooks run, so strategies and the data layer both
                // see the resolved type.
                objectType = this.GetObjectType(objectType, objectId);
                string cancellationMessage;
                if (this.OnBeforeMarkState(LocalizationState.ReadyForTranslation, objectType, objectId, sourceLanguage, out cancellationMessage))
                {
                    long result = this.Dal.MarkReadyForTranslation(objectType, objectId, sourceLanguage);
                    this.OnAfterMarkState(LocalizationState.ReadyForTranslation, objectType, objectId, sourceLanguage);
                    return result;
                }

                // Reached only when a strategy cancelled; the thrown message is the one the
                // strategies left in the event arguments, and the finally block still logs the
                // method end.
                throw new Exception(cancellationMessage);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Same veto, write and notify sequence as MarkReadyForTranslation, for the
        /// NotReadyForTranslation state.
        /// </summary>
        public long MarkNotReadyForTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                objectType = this.GetObjectType(objectType, objectId);
                string cancellationMessage;
                if (this.OnBeforeMarkState(LocalizationState.NotReadyForTranslation, objectType, objectId, objectLanguage, out cancellationMessage))
                {
                    long result = Dal.MarkNotReadyForTranslation(objectType, objectId, objectLanguage);
                    this.OnAfterMarkState(LocalizationState.NotReadyForTranslation, objectType, objectId, objectLanguage);
                    return result;
                }

                throw new Exception(cancellationMessage);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Same veto, write and notify sequence as MarkReadyForTranslation, for the DoNotTranslate
        /// state.
        /// </summary>
        public long MarkDoNotTranslate(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                objectType = this.GetObjectType(objectType, objectId);
                string cancellationMessage;
                if (this.OnBeforeMarkState(LocalizationState.DoNotTranslate, objectType, objectId, objectLanguage, out cancellationMessage))
                {
                    long result = Dal.MarkDoNotTranslate(objectType, objectId, objectLanguage);
                    this.OnAfterMarkState(LocalizationState.DoNotTranslate, objectType, objectId, objectLanguage);
                    return result;
                }

                throw new Exception(cancellationMessage);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// This overload runs no strategy hooks and discards the data layer's result.
        /// </summary>
        public void MarkNeedsTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                objectType = this.GetObjectType(objectType, objectId);
                // -1 is passed as the source language; GetContentLocalizationState treats a source
                // language of -1 or less as a record with no source language.
                Dal.MarkNeedsTranslation(objectType, objectId, objectLanguage, -1);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public void MarkOutForTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                objectType = this.GetObjectType(objectType, objectId);
                Dal.MarkOutForTranslation(objectType, objectId, objectLanguage, -1);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Stamps the current UTC time as the source modification date, which
        /// GetContentLocalizationState later reads as a date later than DateTime.MinValue.
        /// </summary>
        public void MarkTranslated(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                objectType = this.GetObjectType(objectType, objectId);
                Dal.MarkTranslated(objectType, objectId, objectLanguage, -1, DateTime.UtcNow);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// The four-argument overloads record the target and source languages explicitly and return
        /// the data layer's result, again without strategy hooks.
        /// </summary>
        public long MarkNeedsTranslation(LocalizableCmsObjectType objectType, long objectId, int targetLanguage, int sourceLanguage)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                objectType = this.GetObjectType(objectType, objectId);
                return Dal.MarkNeedsTranslation(objectType, objectId, targetLanguage, sourceLanguage);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public long MarkOutForTranslation(LocalizableCmsObjectType objectType, long objectId, int targetLanguage, int sourceLanguage)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                objectType = this.GetObjectType(objectType, objectId);
                return Dal.MarkOutForTranslation(objectType, objectId, targetLanguage, sourceLanguage);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// The stored sourceDateModified matters later: with the DoNotTranslate flag set, any date
        /// after DateTime.MinValue makes GetContentLocalizationState report
        /// TranslatedDoNotTranslate.
        /// </summary>
        public long MarkTranslated(LocalizableCmsObjectType objectType, long objectId, int targetLanguage, int sourceLanguage, DateTime sourceDateModified)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                objectType = this.GetObjectType(objectType, objectId);
                return Dal.MarkTranslated(objectType, objectId, targetLanguage, sourceLanguage, sourceDateModified);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Convenience overload that throws away the source language and date.
        /// </summary>
        public LocalizationState GetContentLocalizationState(Int64 contentId, ContentData contentData)
        {
            Int32 sourceLanguage;
            DateTime sourceDateModified;

            return GetContentLocalizationState(contentId, contentData, out sourceLanguage, out sourceDateModified);
        }

        /// <summary>
        /// The out values are set to -1 and DateTime.MinValue before the null check, so callers get
        /// those defaults whenever no source information is found.
        /// </summary>
        public LocalizationState GetContentLocalizationState(Int64 contentId, ContentData contentData, out Int32 sourceLanguage, out DateTime sourceDateModified)
        {
            sourceLanguage = -1;
            sourceDateModified = DateTime.MinValue;
            if (contentData == null)
            {
                return LocalizationState.None;
            }

            return this.GetContentLocalizationState(
                LocalizableCmsObjectType.Content,
                contentId,
                contentData,
                out sourceLanguage,
                out sourceDateModified);
        }

        /// <summary>
        /// Convenience overload that throws away the source language and date.
        /// </summary>
        public LocalizationState GetContentLocalizationState(LocalizableCmsObjectType localizableType, Int64 objectId, ContentData contentData)
        {
            Int32 sourceLanguage;
            DateTime sourceDateModified;

            return GetContentLocalizationState(localizableType, objectId, contentData, out sourceLanguage, out sourceDateModified);
        }

        /// <summary>
        /// Whenever contentData is not null, the localizableType argument is overwritten from
        /// contentData.ContType, so the value passed in has no effect.
        /// </summary>
        public LocalizationState GetContentLocalizationState(LocalizableCmsObjectType localizableType, Int64 objectId, ContentData contentData, out Int32 sourceLanguage, out DateTime sourceDateModified)
        {
            sourceLanguage = -1;
            sourceDateModified = DateTime.MinValue;
            if (contentData == null)
            {
                return LocalizationState.None;
            }

            localizableType = this.GetObjectType(contentData);

            bool isValid = false;

            // A false return means no strategy cancelled, and the content is then treated as
            // valid; when one cancelled, isValid keeps the verdict the strategies reported.
            if (!OnBeforeGetContentLocalizationState(contentData, out isValid))
            {
                Log.WriteVerbose("LocalizationObject.OnBeforeGetContentLocalizationState returned false. No custom criteria.");
                isValid = true;
            }

            // The lookup uses the content's own LanguageId, not a separate language argument.
            List<LocalizationObjectData> localizationObjectDataList = GetLocalizationObjectList(localizableType, objectId, contentData.LanguageId);
            if (localizationObjectDataList != null && localizationObjectDataList.Count > 0)
            {
                // Only the first record is considered, even if the list holds several.
                LocalizationObjectData localizationObject = localizationObjectDataList.First();
                // A record with a source language describes this object as a translation target;
                // the out values are filled only on this branch.
                if (localizationObject.SourceLanguage > -1)
                {
                    sourceLanguage = localizationObject.SourceLanguage;
                    sourceDateModified = localizationObject.SourceDateModified;
                    if (!localizationObject.DoNotTranslate)
                    {
                        return LocalizationState.OutForTranslation;
                    }
                    else
                    {
                        // Example: a record with SourceLanguage 1033, DoNotTranslate set and
                        // SourceDateModified still DateTime.MinValue yields NeedsTranslation; with
                        // any later date it yields TranslatedDoNotTranslate.
                        if (localizationObject.SourceDateModified > DateTime.MinValue)
                        {
                            return LocalizationState.TranslatedDoNotTranslate;
                        }
                        else
                        {
                            return LocalizationState.NeedsTranslation;
                        }
                    }
                }
                else
                {
                    // With no source language the record describes the object itself, and the
                    // DoNotTranslate flag takes priority over every other check.
                    if (localizationObject.DoNotTranslate)
                    {
                        return LocalizationState.DoNotTranslate;
                    }
                    else if (isValid && localizationObject.ReadyForTranslation > contentData.DateModified)
                    {
                        return LocalizationState.ReadyForTranslation;
                    }
                    else
                    {
                        return LocalizationState.NotReadyForTranslation;
                    }
                }
            }
            else
            {
                // Without any record the state comes from the content status alone: "A" or "P"
                // gives ReadyForTranslation, any other non-empty status gives
                // NotReadyForTranslation, and a null or empty status gives None. Strategy validity
                // is not applied on this branch.
                if ("A" == contentData.Status || "P" == contentData.Status)
                {
                    return LocalizationState.ReadyForTranslation;
                }
                if (!string.IsNullOrEmpty(contentData.Status))
                {
                    return LocalizationState.NotReadyForTranslation;
                }
                return LocalizationState.None;
            }
        }

        /// <summary>
        /// Passes straight to the data layer, without start and end logging.
        /// </summary>
        public List<Int64> GetDoNotTranslateList(Int32 language)
        {
            return Dal.GetDoNotTranslateList(language);
        }

        /// <summary>
        /// contentData is not null-checked here; it goes directly into the strategy event
        /// arguments.
        /// </summary>
        public List<LocalizationState> GetAvailableLocalizationStates(ContentData contentData)
        {
            List<LocalizationState> availableStates = new List<LocalizationState>();

            bool isValid = false;
            if (!OnBeforeGetContentLocalizationState(contentData, out isValid))
            {
                Log.WriteVerbose("LocalizationObject.OnBeforeGetContentLocalizationState returned false. No custom criteria.");
                isValid = true;
            }

            // ReadyForTranslation is offered only when the strategies allow it, and it is then
            // first in the list; the other two states are always added.
            if (isValid)
            {
                availableStates.Add(LocalizationState.ReadyForTranslation);
            }

            availableStates.Add(LocalizationState.NotReadyForTranslation);
            availableStates.Add(LocalizationState.DoNotTranslate);

            return availableStates;
        }

        /// <summary>
        /// Resolves the type first, so languages are looked up under the same type the Mark methods
        /// write.
        /// </summary>
        public List<int> GetObjectLanguages(LocalizableCmsObjectType objectType, long objectId)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                objectType = this.GetObjectType(objectType, objectId);
                return Dal.GetObjectLanguages(objectType, objectId);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes by record id, with no type resolution and no strategy hooks.
        /// </summary>
        public void Delete(long id)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                Dal.Delete(id);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        #endregion Operations
        #region Events

        #region Strategy (strategyList)

        /// <summary>
        /// Loaded once per instance from ObjectFactory under the key "LocalizationObject"; every
        /// hook method iterates this same cached list.
        /// </summary>
        protected List<LocalizationObjectStrategy> StrategyList
        {
            get
            {
                if (strategyList == null)
                {
                    strategyList =
                            ObjectFactory.GetStrategyList<LocalizationObjectStrategy>("LocalizationObject");
                }

                return strategyList;
            }
        }

        #endregion Strategy (strategyList)

        #region OnBeforeMarkState

        /// <summary>
        /// Returns true when the state change may go ahead. All strategies share one
        /// event-arguments object, so a cancellation set by one strategy is visible to later ones
        /// and survives to the check after the loop.
        /// </summary>
        private bool OnBeforeMarkState(
            LocalizationState state,
            LocalizableCmsObjectType objectType,
            long objectId,
            int objectLanguage,
            out string cancellationMessage)
        {
            cancellationMessage = string.Empty;
            LocalizationObjectStrategy.LocalizationObjectCancellableEventArgs localizationObjectCancellableEventArgs = new LocalizationObjectStrategy.LocalizationObjectCancellableEventArgs(
                     objectType,
                     objectId,
                     objectLanguage,
                     RequestInformation);

            // An exception thrown by a strategy is swallowed, so a failing strategy neither stops
            // the loop nor cancels the change by itself.
            foreach (var localizationObjectStrategy in this.StrategyList)
            {
                try
                {
                    localizationObjectStrategy.OnBeforeMarkState(state, localizationObjectCancellableEventArgs);
                }
                catch { }
            }

            // Cancellation is checked only after every strategy has run, so the message reported
            // is whatever the event arguments hold at the end.
            if (localizationObjectCancellableEventArgs.IsCancelled)
            {
                cancellationMessage = localizationObjectCancellableEventArgs.CancellationMessage;
                Log.WriteInfo("OnAfterDeleteLocale cancelled: " + localizationObjectCancellableEventArgs.CancellationMessage);
                return false;
            }
            else
            {
                return true;
            }
        }

        #endregion OnBeforeMarkState

        #region OnAfterMarkState

        /// <summary>
        /// Notification only: there is no way to cancel, and exceptions from a strategy are
        /// swallowed so the remaining strategies still run.
        /// </summary>
        private void OnAfterMarkState(LocalizationState state, LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            foreach (var localizationObjectStrategy in this.StrategyList)
            {
                try
                {
                    // A fresh event-arguments object is created for each strategy, so one
                    // strategy's changes are not seen by the next.
                    LocalizationObjectStrategy.LocalizationObjectEventArgs localizationObjectEventArgs = new LocalizationObjectStrategy.LocalizationObjectEventArgs(
                         objectType,
                         objectId,
                         objectLanguage,
                         this.RequestInformation);

                    localizationObjectStrategy.OnAfterMarkState(state, localizationObjectEventArgs);
                }
                catch { }
            }
        }

        #endregion OnAfterMarkState
        #region GetContentLocalizationState

        #region OnBeforeGetContentLocalizationState

        /// <summary>
        /// Execute Before GetContentLocalizationState logic in Strategies.
        /// </summary>
        /// <param name="contentData">The content data.</param>
        /// <param name="isValid">out param isValid</param>
        /// <returns>isCancelled</returns>
        private bool OnBeforeGetContentLocalizationState(ContentData contentData, out bool isValid)
        {
            bool isCancelled = false;
            isValid = false;

            LocalizationObjectStrategy.ContentLocalizationStateEventArgs eventArgs = new LocalizationObjectStrategy.ContentLocalizationStateEventArgs(
                contentData,
                RequestInformation);

            // The event arguments are shared across strategies, so once one strategy cancels, the
            // check below stays true for each later strategy.
            foreach (var localizationObjectStrategy in this.StrategyList)
            {
                try
                {
                    localizationObjectStrategy.OnBeforeGetContentLocalizationState(eventArgs);
                }
                catch { }
                // isValid is read again after each strategy while the arguments stay cancelled, so
                // the final value is the one present after the last strategy runs.
                if (eventArgs.IsCancelled)
                {
                    Log.WriteInfo("custom criteria checks for GetContentLocalizationState cancelled: " + eventArgs.CancellationMessage);
                    isValid = eventArgs.IsValid;
                }
                // Once any strategy has cancelled, the method returns true even if a later
                // strategy clears the flag.
                isCancelled = isCancelled || eventArgs.IsCancelled;
            }

            return isCancelled;
        }

        #endregion OnBeforeGetContentLocalizationState


        #endregion GetContentLocalizationState
        #region GetObjectType

        /// <summary>
        /// For Content, Asset and ContentMetadata the content type is looked up by id and decides
        /// the real type, e.g. an id passed as Asset that belongs to a product catalog becomes
        /// ContentMetadata. Other types pass through unchanged.
        /// </summary>
        private LocalizableCmsObjectType GetObjectType(LocalizableCmsObjectType objectType, long objectId)
        {
            if (objectType == LocalizableCmsObjectType.Content
                || objectType == LocalizableCmsObjectType.Asset
                || objectType == LocalizableCmsObjectType.ContentMetadata)
            {
                long contentType = this.Content.GetContentType(objectId);
                return GetObjectType((int)contentType);
            }

            return objectType;
        }

        private LocalizableCmsObjectType GetObjectType(ContentData contentData)
        {
            return GetObjectType(contentData.ContType);
        }

        /// <summary>
        /// Defaults to Content. ProductCatalog is checked before the asset test, so a content type
        /// matching both becomes ContentMetadata.
        /// </summary>
        private LocalizableCmsObjectType GetObjectType(int contentType)
        {
            LocalizableCmsObjectType objectType = LocalizableCmsObjectType.Content;
            if (contentType == Common.EkEnumeration.CMSContentType.ProductCatalog.GetHashCode())
            {
                objectType = LocalizableCmsObjectType.ContentMetadata;
            }
            else if (EkConstants.IsAssetContentType(contentType, false))
            {
                objectType = LocalizableCmsObjectType.Asset;
            }
            return objectType;
        }
        #endregion GetObjectType
        #endregion Events
        #region Members

        /// <summary>
        /// Backing field for the lazily created Dal property; null until first use.
        /// </summary>
        private DataIO.LocalizationObjectDal dal;
        /// <summary>
        /// Backing field for StrategyList; null until the strategies are first loaded.
        /// </summary>
        private List<LocalizationObjectStrategy> strategyList;

        #endregion Members
    }
}
