/*
 * Passes add, update, delete, single-item and list calls straight through to a CMSGenericDAL<T, U>
 * built from the request information, adding no logic of its own. The DAL is created lazily on
 * first use, and every operation goes through that one instance, so a subclass that stores a
 * derived DAL in the protected field changes where all of them run.
 */
using Jallavik.Cms.Common;
using System.Collections.Generic;

namespace Jallavik.Cms
{
    public class CMSGenericAPI<T, U> : CmsBusinessObject, IBaseCMSAPI<T, U> where T : ICmsDataObject
    {
        #region Init

        public CMSGenericAPI() { }

        public CMSGenericAPI(EkRequestInformation requestInformation)
            : base(requestInformation) { }

        /// <summary>
        /// Protected reference to DAL layer
        /// </summary>
        protected CMSGenericDAL<T, U> _CMSGenericDAL;

        public CMSGenericDAL<T, U> CMSGenericDAL
        {
            get
            {
                // The DAL is created only when the field is null, so a DAL a subclass has already
                // assigned is kept and used.
                if (_CMSGenericDAL == null)
                {
                    _CMSGenericDAL = new CMSGenericDAL<T, U>(RequestInformation);
                }
                return _CMSGenericDAL;
            }
        }

        #endregion

        #region CMSGenericAPI<T, U> Members

        public virtual void Add(T data)
        {
            CMSGenericDAL.Add(data);
        }

        public virtual void Update(T data)
        {
            CMSGenericDAL.Update(data);
        }

        public virtual void Delete(long id)
        {
            CMSGenericDAL.Delete(id);
        }

        public virtual T GetItem(long id)
        {
            return CMSGenericDAL.GetItem(id);
        }

        public virtual List<T> GetList(Criteria<U> criteria)
        {
            return CMSGenericDAL.GetList(criteria);
        }

        #endregion
    }
}
