using Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Extensibility.Commerce
{
    /// <summary>
    /// Provides a base class for CatalogEntry extensibility points.
    /// Create a class that inherits from this class and code your 
    /// custom logic into the appropriate methods.
    /// </summary>
    public abstract class CatalogEntryStrategy : StrategyBase
    {
        /// <summary>
        /// Subclasses override only the hooks they need; every hook here is an empty virtual, so an
        /// unhandled event does nothing.
        /// </summary>
        public CatalogEntryStrategy()
            : base()
        {
        }

        /// <summary>
        /// Occurs before a product is added to the catalog.
        /// Custom extension can perform some work and / or 
        /// alter the product information before the product
        /// is saved to the database.
        /// </summary>
        public virtual void OnBeforeAdd(EntryData entryData, CmsEventArgs args) { }

        /// <summary>
        /// Occurs after a product is added to the catalog.
        /// Custom extension can perform some work after the product
        /// has saved to the database.
        /// </summary>
        public virtual void OnAfterAdd(EntryData entryData, CmsEventArgs args) { }

        /// <summary>
        /// Occurs before a product is modified.
        /// Custom extension can perform some work and / or 
        /// alter the product information before the product
        /// is saved to the database.
        /// </summary>
        public virtual void OnBeforeUpdate(EntryData entryData, CmsEventArgs args) { }

        /// <summary>
        /// Occurs after a product is modified.
        /// Custom extension can perform some work after the product
        /// has saved to the database.
        /// </summary>
        public virtual void OnAfterUpdate(EntryData entryData, CmsEventArgs args) { }

        /// <summary>
        /// Occurs before a product is deleted.
        /// Custom extension can perform some work
        /// </summary>
        public virtual void OnBeforeDelete(long entryId, CmsEventArgs args) { }

        /// <summary>
        /// Occurs after a product is deleted.
        /// Custom extension can perform some work
        /// </summary>
        public virtual void OnAfterDelete(long entryId, CmsEventArgs args) { }

        /// <summary>
        /// Runs after an entry is checked in; it gets only the ID, not the entry data.
        /// </summary>
        public virtual void OnAfterCheckIn(long entryId, CmsEventArgs args) { }

        /// <summary>
        /// Runs after an entry is published; as with delete, only the ID is passed.
        /// </summary>
        public virtual void OnAfterPublish(long entryId, CmsEventArgs args) { }
    }
}
