namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This class represents a password history service client.
    /// </summary>
    public class PasswordHistoryServiceClient : ServiceClient<IPasswordHistory>, IPasswordHistory, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PasswordHistoryServiceClient"/> class.
        /// </summary>
        [InjectionConstructor]
        public PasswordHistoryServiceClient() 
            : base("Commerce/PasswordHistoryService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PasswordHistoryServiceClient"/> class.
        /// </summary>
        /// <param name="authenticationToken">Authentication token issued by provider</param>
        public PasswordHistoryServiceClient(string authenticationToken) 
            : base("Commerce/PasswordHistoryService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// This function adds a new password history.
        /// </summary>
        /// <param name="passwordHistoryData">PasswordHistoryData object to add.</param>
        /// <returns>Returns the added PasswordHistoryData object.</returns>
        public PasswordHistoryData Add(PasswordHistoryData passwordHistoryData)
        {
            try
            {
                // The connection is closed in finally whether the add succeeds or throws.
                return this.ServiceInstance.Add(passwordHistoryData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function updates a password history.
        /// </summary>
        /// <param name="passwordHistoryData">PasswordHistoryData object to update.</param>
        /// <returns>Returns the updated PasswordHistoryData object.</returns>
        public PasswordHistoryData Update(PasswordHistoryData passwordHistoryData)
        {
            try
            {
                return this.ServiceInstance.Update(passwordHistoryData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function deletes a password history.
        /// </summary>
        /// <param name="id">ID of the PasswordHistoryData object to delete.</param>
        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function deletes a password history.
        /// </summary>
        /// <param name="userId">user who exceeded limit of password history.</param>
        /// <param name="number">number of password history to be deleted.</param>
        public void Purge(long userId, int number)
        {
            try
            {
                // The user ID comes first and the count second; the service decides which entries
                // are removed and how many.
                this.ServiceInstance.Purge(userId, number);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a password history.
        /// </summary>
        /// <param name="id">ID of the PasswordHistoryData object to retrieve.</param>
        /// <returns>Returns a PasswordHistoryData object.</returns>
        public PasswordHistoryData GetItem(long id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of password histories.
        /// </summary>
        /// <param name="criteria">Only retrieve history matching criteria.</param>
        /// <returns>Returns a list of PasswordHistory.</returns>
        public List<PasswordHistoryData> GetList(Criteria<PasswordHistoryProperty> criteria)
        {
            try
            {
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function returns the most recent password(s) for a user. Determined by the min count of the criteria and
        /// PasswordHistoryService.MaxPasswordHistory(). Result is ordered by dateCreated in descending order.
        /// </summary>
        /// <param name="userId">ID of the user to retrieve passwords for.</param>
        /// <param name="number">Maximum number of passwords to return, limited by simultaneously by PasswordHistoryService.MaxPasswordHistory.</param>
        /// <returns>Returns the most recent password(s) for a user.</returns>
        public List<PasswordHistoryData> GetRecentPasswords(long userId, int number)
        {
            try
            {
                // The requested count is capped on the service side by its configured maximum, so
                // fewer entries than requested can come back.
                return this.ServiceInstance.GetRecentPasswords(userId, number);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function determines if a given password hash maches the number of recent passwords given.
        /// </summary>
        /// <param name="userId">ID of the user to return whether the match is in the last x recent passwords.</param>
        /// <param name="passwordHash">The password hash of the password to check if it is currently in the history.</param>
        /// <param name="number">Maximum number of passwords to check against, limited by simultaneously by PasswordHistoryService.MaxPasswordHistory.</param>
        /// <returns>True if the hash matches a password, false if not.</returns>
        public bool MatchesRecentPassword(long userId, string passwordHash, int number)
        {
            try
            {
                // Only a hash is sent, never the plain password, and the service compares it with
                // the stored entries.
                return this.ServiceInstance.MatchesRecentPassword(userId, passwordHash, number);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function returns the most recent password(s) for a user. Determined by the min count of the criteria and
        /// PasswordHistoryService.MaxPasswordHistoryDays(). Result is ordered by dateCreated in descending order.
        /// </summary>
        /// <param name="userId">ID of the user to retrieve passwords for.</param>
        /// <param name="days">Maximum number of days for history, limited by simultaneously by PasswordHistoryService.MaxPasswordHistoryDays.</param>
        /// <returns>Returns the most recent password(s) for a user.</returns>
        public List<PasswordHistoryData> GetRecentPasswordsByDay(long userId, int days)
        {
            try
            {
                // The days value is capped on the service side by its configured maximum for days.
                return this.ServiceInstance.GetRecentPasswordsByDay(userId, days);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function determines if a given password hash maches the number of recent passwords given.
        /// </summary>
        /// <param name="userId">ID of the user to return whether the match is in the last x recent passwords.</param>
        /// <param name="passwordHash">The password hash of the password to check if it is currently in the history.</param>
        /// <param name="days">Maximum number of days to look back for password history, limited by simultaneously by PasswordHistoryService.MaxPasswordHistoryDays.
        /// The feature must be enabled in web.config, specifying MaxPasswordHistoryDays property. </param>
        /// <returns>True if the hash matches a password, false if not.</returns>
        public bool MatchesRecentPasswordByDay(long userId, string passwordHash, int days)
        {
            try
            {
                // The day-based check is its own remote call, separate from the count-based check
                // above.
                return this.ServiceInstance.MatchesRecentPasswordByDay(userId, passwordHash, days);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit implementation that forwards to the base class property, so ICmsObject callers
        /// and the base class share one value.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return base.RequestInformation;
            }

            set
            {
                base.RequestInformation = value;
            }
        }
    }
}
