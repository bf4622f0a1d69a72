/*
 * Stores and queries past password hashes per user so that new passwords can be checked against
 * recent ones. Writes go through a permission check on the affected user and, for Add and Update,
 * validation of the data before reaching PasswordHistoryDal. Add trims the user's history straight
 * after inserting, using the entry's PasswordHistoryCount and the request's
 * PasswordReuseTimeSpanDays. Reuse can be checked against a number of newest entries or against a
 * window of days, and both checks compare stored hashes with the given hash as exact strings.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce
{
    using Jallavik.Cms.Commerce.Data;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Exceptions;
    using Jallavik.Cms.Commerce.Helpers;
    using Jallavik.Cms.Extensibility;
    using EkEnumeration = Jallavik.Cms.Common.EkEnumeration;

    public class PasswordHistory : CommerceBaseObject, IPasswordHistory, Jallavik.Cms.ICmsObject
    {
        private PasswordHistoryDal _PasswordHistoryDalInstance;

        #region Constructors

        public PasswordHistory()
            : base()
        {
        }

        public PasswordHistory(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion Constructors


        #region Properties

        internal PasswordHistoryDal PasswordHistoryDal
        {
            get
            {
                // Checked on every access, even when the DAL is already cached.
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }
                if (_PasswordHistoryDalInstance == null)
                {
                    _PasswordHistoryDalInstance = new PasswordHistoryDal(RequestInformation);
                }
                return _PasswordHistoryDalInstance;
            }
        }
        #endregion Properties


        #region Methods

        /// <summary>
        /// Adds a password history entry for a user and purges the older entries.
        /// </summary>
        /// <param name="passwordhistory"></param>
        /// <returns></returns>
        public PasswordHistoryData Add(PasswordHistoryData passwordhistory)
        {
            //non Admin user can only add password history for themselves.
            CheckUserPermission(passwordhistory.UserId);
            long newId = 0;
            // Validation runs after the permission check, so an unauthorised caller gets the
            // permission failure even for invalid data.
            var validationResult = passwordhistory.Validate();
            if (!validationResult.IsValid)
            {
                EkException.ThrowException(new CmsValidationException(validationResult.GetAllValidationMessages(), validationResult));
            }

            // The purge runs before the new Id is written back. If Purge throws, the row stays
            // inserted but the passed object never gets its Id.
            newId = PasswordHistoryDal.Add(passwordhistory);
            Purge(passwordhistory.UserId, passwordhistory.PasswordHistoryCount); //always purge after adding
            passwordhistory.Id = newId;
            return passwordhistory;
        }
        /// <summary>
        /// Updates the password history for a user
        /// </summary>
        /// <param name="passwordhistory"></param>
        /// <returns></returns>
        public PasswordHistoryData Update(PasswordHistoryData passwordhistory)
        {
            //non Admin user can only update password history for themselves.
            var existing = GetItem(passwordhistory.Id);
            // Permission is judged against the user on the stored record, not the UserId in the
            // incoming data. An unknown Id throws from GetItem before any check.
            CheckUserPermission(existing.UserId);
            var validationResult = passwordhistory.Validate();
            if (!validationResult.IsValid)
            {
                EkException.ThrowException(new CmsValidationException(validationResult.GetAllValidationMessages(), validationResult));
            }
            PasswordHistoryDal.Update(passwordhistory);
            return passwordhistory;
        }


        /// <summary>
        /// Removes the password history entry.
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id)
        {
            // Loaded first so the permission check uses the owner of the stored entry; an unknown
            // id throws ApplicationException here.
            var passwordHistory = GetItem(id);
            //non Admin user can only update password history for themselves.
            CheckUserPermission(passwordHistory.UserId);

            PasswordHistoryDal.Delete(id);
        }

        /// <summary>
        /// Get the specified password history by id
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public PasswordHistoryData GetItem(long id)
        {
            // With descending Id order, the highest Id would be returned if several rows matched.
            var criteria = new Criteria<PasswordHistoryProperty>(PasswordHistoryProperty.Id, EkEnumeration.OrderByDirection.Descending);
            criteria.Filters.Add(new CriteriaFilter<PasswordHistoryProperty>(PasswordHistoryProperty.Id, CriteriaFilterOperator.EqualTo, id));

            var items = GetList(criteria);
            if (items.Count == 0)
            {
                throw new ApplicationException(string.Format(Errors.PasswordHistory_NotFound, id));
            }
            return items[0];
        }

        /// <summary>
        /// Get the list of password histories filter by criteria
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<PasswordHistoryData> GetList(Criteria<PasswordHistoryProperty> criteria)
        {
            return PasswordHistoryDal.GetList(criteria);
        }

        public List<PasswordHistoryData> GetRecentPasswords(long userId, int number)
        {
            var criteria = new Criteria<PasswordHistoryProperty>();
            criteria.AddFilter(PasswordHistoryProperty.UserId, CriteriaFilterOperator.EqualTo, userId);
            // The page size caps the result at number rows; for example, number 5 with eight
            // stored entries returns the five newest.
            criteria.PagingInfo.RecordsPerPage = number;
            // Sorted newest first by DateCreated, so the page of "number" holds the most
            // recent entries.
            criteria.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
            criteria.OrderByField = PasswordHistoryProperty.DateCreated;
            return PasswordHistoryDal.GetList(criteria);
        }

        /// <summary>
        /// Unlike GetRecentPasswords, entries are selected by creation time rather than by count,
        /// and they come back oldest first.
        /// </summary>
        public List<PasswordHistoryData> GetRecentPasswordsByDay(long userId, int days)
        {
            var criteria = new Criteria<PasswordHistoryProperty>();

            // Example: days 30 gives a window from 30 days before now up to now, with both bounds
            // computed in UTC and both ends inclusive.
            var existingdatetime = System.DateTime.UtcNow;
            var startdatetime = existingdatetime.AddDays(-(days));

            criteria.AddFilter(PasswordHistoryProperty.UserId, CriteriaFilterOperator.EqualTo, userId);
            criteria.AddFilter(PasswordHistoryProperty.DateCreated, CriteriaFilterOperator.GreaterThanOrEqualTo, startdatetime);
            criteria.AddFilter(PasswordHistoryProperty.DateCreated, CriteriaFilterOperator.LessThanOrEqualTo, existingdatetime);
            criteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
            criteria.OrderByField = PasswordHistoryProperty.DateCreated;
            return PasswordHistoryDal.GetList(criteria);
        }

        public bool MatchesRecentPassword(long userId, string passwordHash, int number)
        {

            var matchFound = false;
            List<PasswordHistoryData> existingPasswords = new List<PasswordHistoryData>();
            // Only the newest number entries are compared, so a hash used before them is not
            // found. The comparison is ordinal and case-sensitive, so passwordHash must be
            // produced the same way as the stored hashes.
            existingPasswords = GetRecentPasswords(userId, number);
            if (existingPasswords.Count > 0)
            {
                for (int i = 0; i < existingPasswords.Count; i++)
                {
                    if (existingPasswords[i].PasswordHash == passwordHash)
                    {
                        matchFound = true;
                        break;
                    }
                }
            }
            else
            {
                matchFound = false;
            }
            return matchFound;
        }


        public bool MatchesRecentPasswordByDay(long userId, string passwordHash, int days)
        {
            // A zero or negative window skips the query and reports no match.
            if (days <= 0)
            {
                return false;
            }
            var matchFound = false;
            List<PasswordHistoryData> existingPasswords = new List<PasswordHistoryData>();
            existingPasswords = GetRecentPasswordsByDay(userId, days);
            if (existingPasswords.Count > 0)
            {
                for (int i = 0; i < existingPasswords.Count; i++)
                {
                    if (existingPasswords[i].PasswordHash == passwordHash)
                    {
                        matchFound = true;
                        break;
                    }
                }
            }
            else
            {
                matchFound = false;
            }
            return matchFound;
        }

        public void Purge(long userId, int number)
        {
            //non Admin user can only update password history for themselves.
            CheckUserPermission(userId);
            // Passes both the count to keep and the request's reuse window in days to the DAL,
            // which applies them.
            PasswordHistoryDal.Purge(userId, number, RequestInformation.PasswordReuseTimeSpanDays);
        }

        #endregion Methods

    }//end class
}// end namespace
