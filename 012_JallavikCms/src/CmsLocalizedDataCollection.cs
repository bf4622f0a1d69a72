using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    /// <summary>
    /// Represents a collection of objects in multiple languages.  It can be 
    /// used to get the appropriate object in a given language, falling back 
    /// on the default language if objects of that language are not available.
    /// </summary>
    /// <typeparam name="T">The type of the objects contained.</typeparam>
    [Serializable]
    public class CmsLocalizedDataCollection<T> : Collection<T> where T : CmsLocalizedData<T>
    {
        #region Constructors

        /// <summary>
        /// Creates a new CmsMessageCollection.
        /// </summary>
        public CmsLocalizedDataCollection() : this(new List<T>()) { }

        /// <summary>
        /// Creates a new CmsMessageCollection.
        /// </summary>
        public CmsLocalizedDataCollection(int defaultLanguageId) : this(new List<T>(), defaultLanguageId) { }

        /// <summary>
        /// Creates a new CmsMessageCollection containing the given list of messages.
        /// </summary>
        /// <param name="list">The list of messages to initialize the 
        /// collection with.</param>
        public CmsLocalizedDataCollection(List<T> list) : this(list, 1033) { }

        /// <summary>
        /// Creates a new CmsMessageCollection containing the given list of messages.
        /// </summary>
        /// <param name="list">The list of messages to initialize the 
        /// collection with.</param>
        public CmsLocalizedDataCollection(List<T> list, int defaultLanguageId)
            : base(list)
        {
            // Set before the Id check so the property holds even if the check throws.
            DefaultLanguageId = defaultLanguageId;

            // An empty list is accepted; the first item added later fixes the Id.
            if (list.Count > 0)
            {
                long currentId = list[0].Id;
                foreach (T localizedData in list)
                {
                    if (localizedData.Id != currentId)
                    {
                        throw new Exception("The supplied list has different Objects in it.  Only Objects of the same Id can be added to the collection.");
                    }
                }
            }
        }    
        
        #endregion

        #region Properties

        /// <summary>
        /// Relies on the backing store being the List passed to the base constructor; any other
        /// store gives null here.
        /// </summary>
        private List<T> BaseList
        {
            get
            {
                return this.Items as List<T>;
            }
        }

        /// <summary>
        /// Gets the default item - consisting of the object with a LanguageId 
        /// matching DefaultLanguageId.
        /// </summary>
        private T DefaultItem
        {
            get
            {
                // Cached on first use and never reset, so later inserts or a changed
                // DefaultLanguageId do not update it.
                if (_defaultItem == null)
                {
                    // A zero or negative default language is rejected only at this point, not at
                    // construction.
                    if (DefaultLanguageId <= 0)
                    {
                        throw new InvalidOperationException("DefaultLanguageId must be set before CmsMessageCollection can be used.");
                    }

                    // Find returns null when no item has the default language, and that null is
                    // what gets cached.
                    _defaultItem = BaseList.Find(delegate(T match)
                    {
                        return match.LanguageId == DefaultLanguageId;
                    });
                }

                return _defaultItem;
            }
        }

        /// <summary>
        /// Gets or sets the language ID of the default item.  This value must 
        /// be set before calling FindItemForLanguage.
        /// </summary>
        public int DefaultLanguageId
        {
            get;
            set;
        }

        #endregion

        #region Public
        
        /// <summary>
        /// Finds the item for the given language id.  If there is no item for
        /// the given language, DefaultMessage is returned.
        /// </summary>
        /// <param name="languageId">The language id of the message to 
        /// find.</param>
        /// <returns></returns>
        public T FindItemForLanguage(int languageId)
        {
            T item = BaseList.Find(delegate(T match)
            {
                return match.LanguageId == languageId;
            });

            // Fallback can still yield null if the default language is missing too.
            if (item == null)
            {
                item = DefaultItem;
            }

            return item;
        }   
        #endregion

        #region Protected

        /// <summary>
        /// Inserts an item into this collection.  Throws an exception if the 
        /// added item has a different Id than items already in the collection.
        /// </summary>
        /// <param name="index">The index at which item should be inserted.</param>
        /// <param name="item">The CmsMessage to insert.</param>
        protected override void InsertItem(int index, T item)
        {
            // Id of the first item acts as the collection's Id; index 0 is checked whatever the
            // insert position.
            if (Items.Count > 0 && this[0].Id != item.Id)
            {
                throw new Exception("The supplied item has a different Id than the existing items in the collection.  Only items of the same Id can be added to the collection.");
            }

            base.InsertItem(index, item);
        }

        /// <summary>
        /// Sets an item in this collection.  Throws an exception if the new
        /// item has a different Id than the existing item already in that position.
        /// </summary>
        /// <param name="index">The index at which item should be inserted.</param>
        /// <param name="item">The CmsMessage to insert.</param>
        protected override void SetItem(int index, T item)
        {
            // Replacement must keep the same Id, so the collection's Id cannot change through the
            // indexer.
            if (this[index].Id != item.Id)
            {
                throw new Exception("The supplied item has a different Id than the existing item in the collection.  Only items of the same Id can be added to the collection.");
            }

            base.SetItem(index, item);
        }
        
        #endregion

        #region Private

        private T _defaultItem;

        #endregion
    }
}
