/*
 * Copies a catalog entry to a new entry. It loads the source, clears its id so the add creates a
 * new record, and chooses the target folder. It rejects folders that are not catalog folders, then
 * adds the copy either published or checked in. Unless inventory management is disabled, it clones
 * the source's inventory record onto the new id. Helpers are created on first use and need request
 * information, so the parameterless constructor must be followed by assigning RequestInformation.
 * Any exception is logged and rethrown unchanged.
 */
using System;
using System.Collections.Generic;

using System.Data;

using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Behaviors.Content;
using Jallavik.Cms.Content.Behaviors;
using Jallavik.Cms.Common.Behaviors;
using Jallavik.Cms.Extensibility.Commerce;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Content;

using static Jallavik.Cms.Common.EkEnumeration;

namespace Jallavik.Cms.Commerce.Catalog.Behaviors
{
    public class CopyEntryBehavior : ICopyBehavior
    {
        private EkRequestInformation _requestInformationInstance;
        private CatalogDal _catalogDalInstance;
        private Pricing _pricingService;
        /// <summary>
        /// This field is replaced with a fresh CatalogEntry on each Copy call, so it holds the
        /// object used by the most recent copy.
        /// </summary>
        private CatalogEntry _catalog;
        private CmsInventory _inventory;
        private EkContent _content;
        private EkMessageHelper _messages;

        /// <summary>
        /// This property is used only to look up the error text when the target folder is not a
        /// catalog folder.
        /// </summary>
        protected EkMessageHelper Messages
        {
            get
            {
                if (_requestInformationInstance == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_messages == null)
                {
                    _messages = new EkMessageHelper(_requestInformationInstance);
                }

                return _messages;
            }
            set
            {
                _messages = value;
            }
        }

        protected Pricing PricingService
        {
            get
            {
                if (_requestInformationInstance == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_pricingService == null)
                    _pricingService = new Pricing(_requestInformationInstance);

                return _pricingService;
            }
            set
            {
                _pricingService = value;
            }
        }

        protected CatalogDal CatalogDataAccessLayer
        {
            get
            {
                if (_requestInformationInstance == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }


                if (_catalogDalInstance == null)
                {
                    _catalogDalInstance = new CatalogDal(_requestInformationInstance);
                }

                return _catalogDalInstance;
            }
            set
            {
                _catalogDalInstance = value;
            }
        }

        /// <summary>
        /// CheckFolder reads the folder type through this property.
        /// </summary>
        protected EkContent Content
        {
            get
            {
                if (_requestInformationInstance == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_content == null)
                    _content = new EkContent(_requestInformationInstance);

                return _content;
            }
            set
            {
                _content = value;
            }
        }

        protected EkRequestInformation RequestInformation
        {
            get
            {
                return _requestInformationInstance;
            }
            set
            {
                _requestInformationInstance = value;
            }
        }

        public CopyEntryBehavior() { }

        public CopyEntryBehavior(EkRequestInformation requestInformation)
        {
            _requestInformationInstance = requestInformation;
            // The field is passed by ref, so ValidateRI may swap in a different instance.
            EkRequestInformation.ValidateRI(ref _requestInformationInstance);
        }

        public long Copy(long id, int languageId, long targetFolderID, bool setPublished, bool communityOverride, IDbTransaction transaction)
        {
            long newEntryId = 0;
            EntryData data = null;

            _catalog = new CatalogEntry(RequestInformation);

            try
            {
                data = _catalog.GetItem(id);
                // The id is reset to 0 so the add calls treat the data as new. The result is read
                // back from data.Id afterwards, so Copy returns whatever id the add call leaves on
                // this object.
                data.Id = 0;

                // A zero target keeps the source folder: a source in folder 42 is copied to 42. A
                // target of 57 moves the copy's FolderId to 57.
                if (0 == targetFolderID)
                {
                    targetFolderID = data.FolderId;
                }
                else if (targetFolderID != data.FolderId)
                {
                    data.FolderId = targetFolderID;
                }

                // The check runs before any add, so a non-catalog folder throws and no entry or
                // inventory record is written.
                CheckFolder(targetFolderID);

                // A published copy goes through AddList with a one-item list. Otherwise the copy
                // is added and checked in in one call.
                if (setPublished)
                {
                    List<EntryData> entryDataList = new List<EntryData>();
                    entryDataList.Add(data);

                    _catalog.AddList(entryDataList);
                }
                else
                {
                    _catalog.AddAndCheckIn(data);
                }

                newEntryId = data.Id;

                // The flag comes from the source data, so a source with inventory management
                // disabled produces a copy with no inventory record.
                if (!data.DisableInventoryManagement)
                {
                    _inventory = new CmsInventory(RequestInformation);
                    // The source's inventory is loaded by the original id and saved again under
                    // the new entry id.
                    InventoryData inventoryData = _inventory.GetInventory(id);
                    inventoryData.EntryId = newEntryId;
                    _inventory.SaveInventory(inventoryData);
                }
            }
            catch (Exception Ex)
            {
                EkException.LogException(Ex);
                // The bare throw keeps the original stack trace after logging.
                throw;
            }

            return newEntryId;
        }

        /// <summary>
        /// This throws a plain Exception whose text is looked up by message key when the folder
        /// type is anything other than Catalog.
        /// </summary>
        private void CheckFolder(long folderId)
        {
            FolderType folderType = Content.GetFolderType(folderId);

            if (folderType != EkEnumeration.FolderType.Catalog)
            {
                throw (new Exception(Messages.GetMessage("lbl folder is not catalog")));
            }
        }
    }
}
