using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;

    /// <summary>
    /// Handles calls from the CMS localization APIs.
    /// </summary>
    public abstract class LocalizationObjectStrategy : StrategyBase
    {
        /// <summary>
        /// Sets ObjectId again after the base constructor has already stored it, so both hold the
        /// same value. The setters are protected, so handlers can read the object type and language
        /// but not change them.
        /// </summary>
        public class LocalizationObjectCancellableEventArgs : CmsEventArgs
        {
            public LocalizationObjectCancellableEventArgs(LocalizableCmsObjectType objectType,
                long objectId, int objectLanguage, EkRequestInformation requestInformation)
                : base(objectId, requestInformation)
            {
                this.ObjectType = objectType;
                this.ObjectId = objectId;
                this.ObjectLanguage = objectLanguage;
            }
            public LocalizableCmsObjectType ObjectType { get; protected set; }
            public int ObjectLanguage { get; protected set; }
        }
        /// <summary>
        /// Same shape as the cancellable arguments. It is used after marking, when setting
        /// IsCancelled has no effect to rely on.
        /// </summary>
        public class LocalizationObjectEventArgs : CmsEventArgs
        {
            public LocalizationObjectEventArgs(LocalizableCmsObjectType objectType, long objectId, int objectLanguage, EkRequestInformation requestInformation)
                : base(objectId, requestInformation)
            {
                this.ObjectType = objectType;
                this.ObjectId = objectId;
                this.ObjectLanguage = objectLanguage;
            }
            public LocalizableCmsObjectType ObjectType { get; protected set; }
            public int ObjectLanguage { get; protected set; }
        }

        public class ContentLocalizationStateEventArgs : CmsEventArgs
        {
            /// <summary>
            /// Uses the parameterless base constructor, so ObjectId stays -1 and the content is
            /// identified only by ContentId. contentData must not be null.
            /// </summary>
            public ContentLocalizationStateEventArgs(ContentData contentData, EkRequestInformation requestInfo)
            {
                this.ContentId = contentData.Id;
                this.ContentLanguageId = contentData.LanguageId;
                this.RequestInformation = requestInfo;
                this.MetaData = contentData.MetaData;
            }
            /// <summary>
            /// Leaves RequestInformation null. Handlers must handle its absence.
            /// </summary>
            public ContentLocalizationStateEventArgs(ContentData contentData)
            {
                this.ContentId = contentData.Id;
                this.ContentLanguageId = contentData.LanguageId;
                this.MetaData = contentData.MetaData;
            }

            /// <summary>
            /// Holds the same array reference that contentData carries, not a copy, so edits reach
            /// the content's metadata.
            /// </summary>
            public ContentMetaData[] MetaData { get; protected set; }

            public long ContentId { get; protected set; }

            public int ContentLanguageId { get; protected set; }

            /// <summary>
            /// The validity of the content localization state.  Settable
            /// such that if it's not already set to valid it can be set 
            /// as such based on other extensibility events.
            /// </summary>
            private bool _isValid;
            /// <summary>
            /// Starts false. Setting it to true makes the caller read the state from the database,
            /// and leaving it false returns false without a database read.
            /// </summary>
            public bool IsValid
            {
                get { return _isValid; }
                set { _isValid = value; }
            }
        }
        /// <summary>
        /// Fires before a localizable CMS entity is marked in a given state.
        /// </summary>
        /// <param name="state">CMS entity's current localization state.</param>
        /// <param name="eventArgs">
        /// <para>
        /// A <see cref="LocalizationObjectCancellableEventArgs"/> that can be
        /// set to cancel the mark call.
        /// </para>
        /// </param>
        public virtual void OnBeforeMarkState(LocalizationState state,
            LocalizationObjectCancellableEventArgs eventArgs) { }

        /// <summary>
        /// Fires after a localizable CMS entity has been marked in some state.
        /// </summary>
        /// <param name="state">Localization state the entity was marked in.</param>
        /// <param name="eventArgs">
        /// <para>
        /// A <see cref="LocalizationObjectEventArgs"/>.
        /// </para>
        /// </param>
        public virtual void OnAfterMarkState(LocalizationState state,
            LocalizationObjectEventArgs eventArgs) { }

        /// <summary>
        /// Fires before the content localization state has been pulled 
        /// from the database.
        /// </summary>
        /// <param name="eventArgs">
        /// This class has <code>IsValid</code>, a settable boolean
        /// indicating whether the content localization is valid.
        /// Note that if it's set to false during extensibility because
        /// subscription's also been marked to false (the assumed default
        /// if nothing subscribes) or had been marked false before firing
        /// this event, then the content localization state will be
        /// returned by the API without hitting the database as false.
        /// However if the content localization state is false, but this
        /// event sets it to true, then the content localization state
        /// will be returned from the database (since it is possible that
        /// a client side service will continue to check false for some
        /// extensibility button clicked server side, but will not
        /// return that information to the client until the components
        /// are saved).
        /// </param>
        public virtual void OnBeforeGetContentLocalizationState(ContentLocalizationStateEventArgs eventArgs) { }
    }
}
