using System.Data.Common;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.Community.Data
{
    /// <summary>
    /// Class containing common methods for Community Data access layer
    /// </summary>
    /// <seealso cref="ForumDal"/>
    public class CommunityDal : EkDataAccess
    {
        /// <summary>
        /// Create instance of CommunityDal
        /// </summary>
        /// <param name="requestInformation"></param>
        public CommunityDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Caller requesting information
        /// </summary>
        protected EkRequestInformation RequestInformation
        {
            get
            {
                // This exposes the request information held by the base data-access class.
                return this.m_objRI;
            }
        }
        /// <summary>
        /// Method provides the mechanism to handle transactions.
        /// </summary>
        /// <returns></returns>
        internal CmsTransactionManager BeginTransaction()
        {
            // The transaction is bound to this caller's request information.
            return CmsTransactionManager.BeginTransaction(this.RequestInformation);
        }

    }//end class
}//end namespace
