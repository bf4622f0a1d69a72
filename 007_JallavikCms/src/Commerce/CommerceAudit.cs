/*
 * Reads commerce audit records through a data-access object that is created lazily from the
 * request information and reused for later calls. GetItem builds an Id-equals criteria and
 * delegates to GetList, which passes criteria straight to that data-access object.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce.Data;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents ECommerce audit data
    /// </summary>
    public class CommerceAudit : CommerceBaseObject, ICommerceAudit
    {
        private CommerceAuditDal _CommerceAuditDalInstance;

        #region Constructors

        public CommerceAudit()
        : base() { }

        public CommerceAudit(EkRequestInformation requestInformation)
            : base(requestInformation) 
        { }

        #endregion

        #region Access
        
        internal CommerceAuditDal CommerceAuditDal
        {
            // Each read first checks the request information and throws InvalidOperationException
            // when it is null, even after the data-access object exists; that object is built once
            // and then reused.
            get
            {
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }
                if (_CommerceAuditDalInstance == null)
                {
                    _CommerceAuditDalInstance = new CommerceAuditDal(RequestInformation);
                }
                return (_CommerceAuditDalInstance);
            }
        }

        /// <summary>
        /// Gets a specific audit
        /// </summary>
        /// <param name="id">identifier</param>
        /// <returns>an instance of CommerceAuditData</returns>
        public CommerceAuditData GetItem(long id)
        {
            Criteria<CommerceAuditProperty> criteria = new Criteria<CommerceAuditProperty>(CommerceAuditProperty.Id, EkEnumeration.OrderByDirection.Descending);
            // The filter keeps only audits whose Id equals the given value.
            criteria.Filters.Add(new CriteriaFilter<CommerceAuditProperty>(CommerceAuditProperty.Id, CriteriaFilterOperator.EqualTo, id));

            List<CommerceAuditData> auditList = GetList(criteria);
            // With no match an ApplicationException carrying the id is thrown instead of returning
            // null; with several matches the first one returned by GetList wins.
            if (auditList.Count > 0)
            {
                return auditList[0];
            }

            throw (new ApplicationException(String.Format(Errors.CommerceAudit_NotFound, id)));
        }

        /// <summary>
        /// Get all audits by criteria
        /// </summary>
        /// <param name="criteria">Criteria&lt;CommerceAuditProperty&gt; to filter out the list of audits</param>
        /// <returns>List of CommerceAuditData</returns>
        public List<CommerceAuditData> GetList(Criteria<CommerceAuditProperty> criteria)
        {
            // The criteria are passed on unchanged.
            return (CommerceAuditDal.GetList(criteria));
        }

        #endregion
    }
}
