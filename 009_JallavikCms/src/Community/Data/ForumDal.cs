/*
 * Declares ForumDal, a CommunityDal subclass with one private string constant and a constructor
 * that passes request information to its base.
 */
using System.Data.SqlClient;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Community.Data
{
    public class ForumDal : CommunityDal
    {

		#region Constants

		private const string PROC_Forum_CREATE = "cms_createForum"; 

		#endregion

        #region Constructor

        /// <summary>
        /// Has an empty body, so any handling of the request information is left to the
        /// CommunityDal constructor.
        /// </summary>
        public ForumDal(EkRequestInformation requestInformation):base(requestInformation)
        {

        } 

        #endregion
    }
}
