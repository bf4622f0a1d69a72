/*
 * Reads, saves and lists inventory records for catalog entries by passing every call straight to
 * one data-access object, with no permission check or validation of its own. The data-access
 * object is built on first use from the object's request information.
 */
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce
{
    public class CmsInventory : CommerceBaseObject
    {
        private InventoryDal _inventoryDal;

        #region Constructors1

        public CmsInventory() : base()
        {
        }
        public CmsInventory(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        #endregion Constructors

        #region Properties

        protected InventoryDal InventoryDal
        {
            get
            {
                // Built once and reused, so all later calls share the request context seen at
                // first access.
                if (_inventoryDal == null)
                {
                    _inventoryDal = new InventoryDal(RequestInformation);
                }
                return _inventoryDal;
            }
        }
        #endregion Properties

        #region Methods

        public InventoryData GetInventory(long entryId)
        {

            return InventoryDal.GetInventory(entryId);
        }

        public void SaveInventory(InventoryData inventory)
        {
            InventoryDal.SaveInventory(inventory);
        }

        public List<InventoryData> GetList( Criteria<InventoryProperty> criteria)
        {
            return InventoryDal.GetList(criteria);
        }

        #endregion Methods
    }


}
