/*
 * Business-layer front for DxH user connection records. Each public method writes start and end
 * log entries and hands the work to a DxHUserConnectionDal that is created on first use and kept
 * for the life of the instance. Add and Update validate the data object before reaching the data
 * layer. GetItem reuses GetList with an id filter.
 */
using System.Collections.Generic;
using Jallavik.Cms.Settings.DataIO;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings.DxH;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.BusinessObjects.Settings.DxH
{
    public class DxHUserConnection : CmsBusinessObject, IDxHUserConnection
    {
        DxHUserConnectionDal _DxHUserConnectionDal;

        private DxHUserConnection()
        {
        }

        public DxHUserConnection(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Lazily creates the data-access object with this instance's request information; later
        /// calls reuse the same one.
        /// </summary>
        private DxHUserConnectionDal DxHUserConnectionDal
        {
            get
            {
                if (this._DxHUserConnectionDal == null)
                {
                    this._DxHUserConnectionDal = new DxHUserConnectionDal(this.RequestInformation);
                }
                return this._DxHUserConnectionDal;
            }
        }

        public void Add(DxHUserConnectionData dxhUserConnectionData)
        {
            Log.WriteStartMethod();
            // Validation runs before the try block, so if it throws, the DAL is never called and
            // no end entry is logged for this call.
            this.ValidateDataObject(dxhUserConnectionData);
            try
            {
                this.DxHUserConnectionDal.Add(dxhUserConnectionData);
            }
            finally
            {
                // Being in finally, the end entry is logged whether the DAL call returns or
                // throws.
                Log.WriteEndMethod();
            }
        }

        public void Update(DxHUserConnectionData dxhUserConnectionData)
        {
            Log.WriteStartMethod();
            this.ValidateDataObject(dxhUserConnectionData);
            try
            {
                this.DxHUserConnectionDal.Update(dxhUserConnectionData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                this.DxHUserConnectionDal.Delete(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public DxHUserConnectionData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                var criteria = new DxHUserConnectionCriteria();
                criteria.AddFilter(DxHUserConnectionProperty.Id, CriteriaFilterOperator.EqualTo, id);

                var list = this.GetList(criteria);
                // If several rows match the id, the first in returned order is used; no match
                // gives null.
                if (list.Count > 0)
                {
                    return list[0];
                }
                return null;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public List<DxHUserConnectionData> GetList(Jallavik.Cms.Common.Criteria<DxHUserConnectionProperty> criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return this.DxHUserConnectionDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Explicit interface member. The ref criteria is never reassigned, so the caller keeps the
        /// same object it passed.
        /// </summary>
        List<DxHUserConnectionData> IDxHUserConnection.GetListRef(ref Criteria<DxHUserConnectionProperty> criteria)
        {
            return this.GetList(criteria);
        }
    }
}
