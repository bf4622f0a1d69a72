using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Business class representing the ability to perform CRUD operations on the Commerce_PasswordHistory table.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(PasswordHistoryData))]
    [ServiceKnownType(typeof(Criteria<PasswordHistoryProperty>))]
    [ServiceKnownType(typeof(PasswordHistoryCriteria))]
    [ServiceKnownType(typeof(List<long>))]
    public interface IPasswordHistory : ICmsObject
    {
        /// <summary>
        /// Inserts a new passwordhistory
        /// </summary>
        /// <example>
        /// Caution : When calling this business method from a WCF service operation, you must use only the predefined <see cref="System.Type">.NET Framework System.Types</see> or <see cref="Jallavik.Cms.Common">Jallavik.Cms.Common</see> library
        /// </example>
        [OperationContract(Action = "Add")]
        PasswordHistoryData Add(PasswordHistoryData passwordhistory);

        /// <summary>
        /// Updates a current passwordhistory
        /// </summary>
        [OperationContract(Action = "Update")]
        PasswordHistoryData Update(PasswordHistoryData passwordhistory);

        /// <summary>
        /// Removes a passwordhistory
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Deletes all but the <code>number</code> however many most recent password history records for the user.
        /// </summary>
        [OperationContract(Action = "Purge")]
        void Purge(long userId, int number);

        /// <summary>
        /// Gets a passwordhistory
        /// </summary>
        [OperationContract(Action = "GetItem")]
        PasswordHistoryData GetItem(long id);

        /// <summary>
        /// Gets a filtered list of passwordhistory
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<PasswordHistoryData> GetList(Criteria<PasswordHistoryProperty> criteria);

        /// <summary>
        /// Gets a list of the most recent <code>number</code> password history records for the user.
        /// </summary>
        [OperationContract(Action = "GetRecentPasswords")]
        List<PasswordHistoryData> GetRecentPasswords(long userId, int number);

        /// <summary>
        /// Determines if the given password hash matches any of the user's password hashes in the user's recent password history.
        /// </summary>
        [OperationContract(Action = "MatchesRecentPassword")]
        bool MatchesRecentPassword(long userId, string passwordHash, int number);

        /// <summary>
        /// Gets a list of the most recent <code>days</code> worth of password history records for the user.  Number of days counts
        /// the most recent date as day one, and looks back from there.  So a value of one only returns the most recent password history record.
        /// </summary>
        [OperationContract(Action = "GetRecentPasswordsByDay")]
        List<PasswordHistoryData> GetRecentPasswordsByDay(long userId, int days);

        /// <summary>
        /// Determines if the given password hash matches any of the user's password hashes in the user's recent password history,
        /// which is defined as their password hashes for the last (number of days) days.  Number of days counts
        /// the most recent date as day one, and looks back from there.  So a value of one only returns the most recent password history record.
        /// </summary>
        [OperationContract(Action = "MatchesRecentPasswordByDay")]
        bool MatchesRecentPasswordByDay(long userId, string passwordHash, int days);

    } // End Public Interface

} // End Namespace
