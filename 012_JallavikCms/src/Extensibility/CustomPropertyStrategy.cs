/*
 * Declares empty Before and After hooks for adding, updating and deleting custom property
 * definitions and their assignments to objects, so a subclass overrides only what it needs. No
 * constructor is declared, so the compiler supplies a protected parameterless one for this
 * abstract class.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Handles Jallavik CMS custom properties events for strategies
    /// </summary>
    public abstract class CustomPropertyStrategy : StrategyBase
    {
        /// <summary>
        /// Add and update hooks for definitions receive a CustomPropertyData, while the object
        /// variants receive a CustomPropertyObjectData.
        /// </summary>
        public virtual void OnBeforeAddCustomProperty(CustomPropertyData data, CmsEventArgs eventArgs) { }
        public virtual void OnAfterAddCustomProperty(CustomPropertyData data, CmsEventArgs eventArgs) { }

        public virtual void OnBeforeAddCustomPropertyObject(CustomPropertyObjectData data, CmsEventArgs eventArgs) { }
        public virtual void OnAfterAddCustomPropertyObject(CustomPropertyObjectData data, CmsEventArgs eventArgs) { }

        public virtual void OnBeforeUpdateCustomProperty(CustomPropertyData data, CmsEventArgs eventArgs) { }
        public virtual void OnAfterUpdateCustomProperty(CustomPropertyData data, CmsEventArgs eventArgs) { }

        public virtual void OnBeforeUpdateCustomPropertyObject(CustomPropertyObjectData data, CmsEventArgs eventArgs) { }
        public virtual void OnAfterUpdateCustomPropertyObject(CustomPropertyObjectData data, CmsEventArgs eventArgs) { }

        /// <summary>
        /// Deleting a definition is identified by its property id together with a language id.
        /// </summary>
        public virtual void OnBeforeDeleteCustomProperty(long propertyId, int languageId, CmsEventArgs eventArgs) { }
        public virtual void OnAfterDeleteCustomProperty(long propertyId, int languageId, CmsEventArgs eventArgs) { }

        /// <summary>
        /// An object assignment is identified by object id, language id, object type and property
        /// id together, so an override must use all four values to know which assignment was
        /// removed.
        /// </summary>
        public virtual void OnBeforeDeleteCustomPropertyObject(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId, CmsEventArgs eventArgs) { }
        public virtual void OnAfterDeleteCustomPropertyObject(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId, CmsEventArgs eventArgs) { }
    }
}
