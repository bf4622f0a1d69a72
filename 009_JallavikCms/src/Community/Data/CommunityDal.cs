using System;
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

        /// <summary>
        /// Writes the command's text and parameters to the debug output (debug builds' DALs call it
        /// before they run a command).
        /// </summary>
        [System.Diagnostics.Conditional("DEBUG")]
        public static void ShowSqlCommand(DbCommand command)
        {
            System.Diagnostics.Debug.WriteLine(command.CommandText, "SQL");
            foreach (DbParameter parameter in command.Parameters)
            {
                System.Diagnostics.Debug.WriteLine(parameter.ParameterName + " = " + Convert.ToString(parameter.Value), "SQL");
            }
        }

    }//end class
}//end namespace
