using System;
using Microsoft.Practices.EnterpriseLibrary.Validation; // REF: Microsoft.Practices.EnterpriseLibrary.Validation.dll
using Jallavik.Cms.Common;
using System.Xml.Serialization;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Container for a user's notification preference.
    /// </summary>
    [Serializable]
    public class NotificationPreferenceData
    {
        public NotificationPreferenceData() { }

        /// <summary>
        /// Stores the ids as given. Validate checks ActivityTypeId and AgentId later.
        /// </summary>
        public NotificationPreferenceData(
        long id,
        long userId,
        long activityTypeId,
        long objectId,
        long agentId,
        long actionSourceId)
        {
            this.Id = id;
            this.UserId = userId;
            this.ActivityTypeId = activityTypeId;
            this.ObjectId = objectId;
            this.AgentId = agentId;
            this.ActionSourceId = actionSourceId;
        }

        public long Id { get; set; }

        public long UserId { get; set; }

        public long ActivityTypeId { get; set; }

        public long ObjectId { get; set; }

        public long AgentId { get; set; }

        public long ActionSourceId { get; set; }

        /// <summary>
        /// The state of the data that should be used when persisting changes to Jallavik's database
        /// </summary>
        public EkEnumeration.DataState DataState { get; set; }

        /// <summary>
        /// Validates an instance of this entity.
        /// </summary>
        /// <returns></returns>
        public ValidationResults Validate()
        {
            ValidationResults result = new ValidationResults();

            // 0 is accepted as an activity type, and only negative values fail. AgentId, by
            // contrast, must be at least 1.
            if (this.ActivityTypeId < 0)
            {
                result.AddResult(new ValidationResult("A valid ActivityType is needed.",
                this, "ActivityType", "", null));
            }

            if (this.AgentId <= 0)
            {
                // The message and key say ProviderId, but the value checked is AgentId.
                result.AddResult(new ValidationResult("ProviderId must be greater than 0.",
                this, "ProviderId", "", null));
            }

            return result;

        }

        /// <summary>
        /// Clones this NotificationPreferenceData instance.
        /// </summary>
        /// <returns>A new instance of NotificationPreferenceData.</returns>
        public NotificationPreferenceData Clone()
        {
            // DataState is not passed to the constructor, so the clone gets the default DataState
            // rather than this instance's.
            return new NotificationPreferenceData(Id, UserId, ActivityTypeId, ObjectId, AgentId, ActionSourceId);
        }
    }
}
