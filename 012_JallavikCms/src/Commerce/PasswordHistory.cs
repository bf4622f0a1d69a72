using Microsoft.Practices.EnterpriseLibrary.Validation;
using System;
using System.Xml.Serialization;
using Jallavik.Cms.Contracts;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Class to represet search criteria for the user password history plugins. (Retrieve)
    /// </summary>
    [Serializable]
    public class PasswordHistoryCriteria : Jallavik.Cms.Common.Criteria<PasswordHistoryProperty>
    {
        /// <summary>
        /// Uses the base class defaults for sort field and direction.
        /// </summary>
        public PasswordHistoryCriteria() : base() { }
                
        public PasswordHistoryCriteria(PasswordHistoryProperty orderByField, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }

    /// <summary>
    /// One recorded password change for a user, kept as a hash together with the history count.
    /// </summary>
    [Serializable]
    public class PasswordHistoryData
    {
        public PasswordHistoryData() { }

        /// <summary>
        /// ChangeDate stays MinValue here; Validate is what stamps it.
        /// </summary>
        public PasswordHistoryData(long userId, string passwordHash, int passwordHistoryCount = 0)
        {
            this.UserId = userId;
            this.PasswordHash = passwordHash;
            this.PasswordHistoryCount = passwordHistoryCount;
        }

        #region Private Variables

        private long _Id;
        private long _UserId;
        private String _PasswordHash = "";
        private int _PasswordHistoryCount;
        private DateTime _ChangeDate = DateTime.MinValue;

        #endregion

        /// <summary>
        /// Gets or sets the id of the password history.
        /// </summary>
        public long Id
        {
            get { return this._Id; }
            set { this._Id = value; }
        }

        /// <summary>
        /// Gets or sets the user id.
        /// </summary>
        public long UserId
        {
            get { return this._UserId; }
            set { this._UserId = value; }
        }

        /// <summary>
        /// Gets or sets the password hash.
        /// </summary>
        public string PasswordHash
        {
            get { return this._PasswordHash; }
            set { this._PasswordHash = value; }
        }

        /// <summary>
        /// Gets or sets the number of revisions that have ben recorded into history.
        /// </summary>
        public int PasswordHistoryCount
        {
            get { return this._PasswordHistoryCount; }
            set { this._PasswordHistoryCount = value; }
        }

        /// <summary>
        /// Gets or sets the date of the change.
        /// </summary>
        public DateTime ChangeDate
        {
            get { return this._ChangeDate; }
            set { this._ChangeDate = value; }
        }

        /// <summary>
        /// Test for, and return, validation errors contained in the current instance of this class.
        /// </summary>
        /// <returns>Validation results collection.</returns>
        public ValidationResults Validate()
        {
            ValidationResults errors = new ValidationResults();

            if (this.UserId < 1)
            {
                // Reported under the "Code" key even though the check is on UserId; the next
                // result uses the same key.
                errors.AddResult(new ValidationResult(Jallavik.Cms.Contracts.Errors.PasswordHistory_UserIdRequired, this, "Code", "", null));
            }

            if (string.IsNullOrEmpty(this.PasswordHash))
            {
                errors.AddResult(new ValidationResult(Jallavik.Cms.Contracts.Errors.PasswordHistory_HashRequired, this, "Code", "", null));
            }

            if (this.ChangeDate == DateTime.MinValue)
            {
                this.ChangeDate = DateTime.UtcNow;
            }
            return errors;
        }
    }
}
