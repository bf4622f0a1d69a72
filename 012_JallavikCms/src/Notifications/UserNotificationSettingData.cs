using System;

namespace Jallavik.Cms.Notifications
{
    using global::Microsoft.Practices.EnterpriseLibrary.Validation;

    /// <summary>
    /// User notification setting data.
    /// </summary>
    [Serializable]
    public class UserNotificationSettingData : CmsData<UserNotificationSettingData>
    {
        /// <summary>
        /// Backing field for the user id property.
        /// </summary>
        private long _userId;

        /// <summary>
        /// Backing field for the notification agent id.
        /// </summary>
        private long _agentId;

        /// <summary>
        /// Backing field for the user's verification code.
        /// </summary>
        private string _verificationCode;

        /// <summary>
        /// Backing field for the is enabled property.
        /// </summary>
        private bool _isEnabled;

        /// <summary>
        /// Backing field for the notification agent.
        /// </summary>
        private NotificationAgentSettingsData _agentSettings;
        
        /// <summary>
        /// Initializes a new instance of the UserNotificationSettingData class.
        /// </summary>
        public UserNotificationSettingData()
        {
        }

        /// <summary>
        /// Initializes a new instance of the UserNotificationSettingData class.
        /// </summary>
        /// <param name="id">The id of this object</param>
        /// <param name="userId">The userId for this object</param>
        /// <param name="agentId">The notification agent's id for this object</param>
        public UserNotificationSettingData(long id, long userId, long agentId)
        {
            // Id is set through the inherited property and the other two go straight to the
            // backing fields. AgentSettings stays null with this overload.
            this.Id = id;
            this._userId = userId;
            this._agentId = agentId;
        }

        /// <summary>
        /// Initializes a new instance of the UserNotificationSettingData class.
        /// </summary>
        /// <param name="id">The id of this object</param>
        /// <param name="userId">The userId for this object</param>
        /// <param name="agentId">The notification agent's id for this object</param>
        /// <param name="agentSettings">The notification agent's properties for this object.</param>
        public UserNotificationSettingData(long id, long userId, long agentId, NotificationAgentSettingsData agentSettings)
        {
            // Same as the three-argument overload, but it also stores the given agent settings. A
            // null value is accepted.
            this.Id = id;
            this._userId = userId;
            this._agentId = agentId;
            this._agentSettings = agentSettings;
        }

        /// <summary>
        /// Gets or sets the UserId for this object.
        /// </summary>
        public long UserId
        {
            get
            {
                return this._userId;
            }
            set
            {
                this._userId = value;
            }
        }

        /// <summary>
        /// Gets or sets the object agent id.
        /// </summary>
        public long AgentId
        {
            get
            {
                return this._agentId;
            }
            set
            {
                this._agentId = value;
            }
        }

        /// <summary>
        /// Gets or sets the user's notification verification code.
        /// </summary>
        public string VerificationCode
        {
            get
            {
                return this._verificationCode;
            }
            set
            {
                this._verificationCode = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not this agent is enabled.
        /// </summary>
        public bool IsEnabled
        {
            get
            {
                return this._isEnabled;
            }
            set
            {
                this._isEnabled = value;
            }
        }

        /// <summary>
        /// Gets or sets the object's agent settings.
        /// </summary>
        public NotificationAgentSettingsData AgentSettings
        {
            get
            {
                return this._agentSettings;
            }
            set
            {
                this._agentSettings = value;
            }
        }

        /// <summary>
        /// Validates this object.
        /// </summary>
        /// <returns>The results of the validation test.</returns>
        public ValidationResults Validate()
        {
            // Only the two ids are checked, so VerificationCode, IsEnabled and AgentSettings may
            // hold anything, including null. An instance from the parameterless constructor fails
            // both checks because both ids start at 0.
            ValidationResults results = new ValidationResults();

            // Zero and negative ids are both rejected. For example, -1 and 0 fail and 1 passes.
            if (this.UserId <= 0)
            {
                results.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult("UserId must be greater than 0.", this, "UserId", string.Empty, null));
            }
            // The AgentId failure is reported under the key ProviderId, so code that looks results
            // up by key must use that name.
            if (this.AgentId <= 0)
            {
                results.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult("ProviderId must be greater than 0.", this, "ProviderId", string.Empty, null));
            }

            // Both failures can be present at once. An empty result set means the object is valid.
            return results;
        }
    }
}
