using System;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Instrumentation;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// API to get PasswordHistory related info
    /// </summary>
    public class PasswordHistoryManager : CmsApi<PasswordHistoryManager>
    {
        #region Private Members

        IPasswordHistory _passwordhistoryservice;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public PasswordHistoryManager()
            : base()
        { }

        /// <summary>
        /// Creates an PasswordHistoryManager with a differnt mode aside for the ContentAPI.Current
        /// </summary>
        /// <param name="mode"></param>
        public PasswordHistoryManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets a Interface of PasswordHistoryService.
        /// </summary>
        protected IPasswordHistory PasswordHistoryService
        {
            get
            {
                if (_passwordhistoryservice == null)
                {
                    _passwordhistoryservice = ObjectFactory.GetPasswordHistory(this.RequestInformation);
                }
                return _passwordhistoryservice;
            }
        }
        #endregion

        #region Manager Methods

        /// <summary>
        /// Adds a PasswordHistory
        /// </summary>
        /// <param name="passwordHistoryData">PasswordHistoryData to be added.</param>
        /// <returns>The added PasswordHistoryData.</returns>
        public PasswordHistoryData Add(PasswordHistoryData passwordHistoryData)
        {
            try
            {
                return this.PasswordHistoryService.Add(passwordHistoryData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a PasswordHistory.
        /// </summary>
        /// <param name="passwordHistoryData">PasswordHistory to be updated.</param>
        /// <returns>The updated PasswordHistory.</returns>
        public PasswordHistoryData Update(PasswordHistoryData passwordHistoryData)
        {
            try
            {
                return PasswordHistoryService.Update(passwordHistoryData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a PasswordHistory.
        /// </summary>
        /// <param name="id">Id of the PasswordHistory to be deleted.</param>
        public void Delete(long id)
        {
            try
            {
                PasswordHistoryService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes  number of records from PasswordHistory which are greater than the latest 'n' records.
        /// </summary>
        /// <param name="userId">User ID</param>
        /// <param name="number">Number of records to purge</param>
        public void Purge(long userId, int number)
        {
            try
            {
                // Keeps the newest 'number' records for the user and removes older ones, following
                // the doc comment. For example, with 10 records and number 3, the 7 oldest would
                // go.
                PasswordHistoryService.Purge(userId, number);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches an Item by Id.
        /// </summary>
        /// <param name="id">Id of the PasswordHistory.</param>
        /// <returns>The PasswordHistory.</returns>
        public PasswordHistoryData GetItem(long id)
        {
            try
            {
                return PasswordHistoryService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a list of PasswordHistoryData.
        /// </summary>
        /// <param name="criteria">PasswordHistory criteria.</param>
        /// <returns>List of PasswordHistoryData.</returns>
        public List<PasswordHistoryData> GetList(PasswordHistoryCriteria criteria)
        {
            try
            {
                return PasswordHistoryService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets PasswordHistory records which are greater than the latest 'n' records.
        /// </summary>
        /// <param name="userId">User ID</param>
        /// <param name="number">Number of records to Get</param>
        /// <returns>PasswordHistoryData objects</returns>
        public List<PasswordHistoryData> GetRecentPasswords(long userId, int number)
        {
            try
            {
                // The same count style as Purge, per the doc comment: number is how many of the
                // latest records to read.
                return PasswordHistoryService.GetRecentPasswords(userId, number);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Checks whether a password hash equals a hash of any password in the PasswordHistory table for a specified user.
        /// </summary>
        /// <param name="userId">User ID</param>
        /// <param name="passwordHash">Password Hash</param>
        /// <param name="number">Number of recent records to check</param>
        /// <returns>True/False</returns>
        public bool MatchesRecentPassword(long userId, string passwordHash, int number)
        {
            try
            {
                // The comparison uses the hash the caller supplies, not a plain password, so the
                // caller must hash it the same way the stored history was hashed.
                return PasswordHistoryService.MatchesRecentPassword(userId, passwordHash, number);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
  
        #endregion
    }
}
