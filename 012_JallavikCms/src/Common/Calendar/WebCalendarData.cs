namespace Jallavik.Cms.Common.Calendar
{
    using System;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Contracts;
    using Microsoft.Practices.EnterpriseLibrary.Validation;

    /// <summary>A web calendar: a folder of the Calendar type that holds events.</summary>
    [Serializable]
    public class WebCalendarData : FolderData
    {
        public WebCalendarData()
            : base()
        {
            this.FolderType = (int)EkEnumeration.FolderType.Calendar;
        }

        /// <summary>
        /// Adds to <paramref name="validationResult"/> what keeps the calendar from being saved (no
        /// name, a folder type other than Calendar) and tells whether the collection is valid.
        /// </summary>
        public override bool IsValid(ValidationResults validationResult)
        {
            if (string.IsNullOrEmpty(this.Name))
            {
                validationResult.AddResult(new ValidationResult(Errors.WebCalendar_NameRequired, this, "Name", string.Empty, null));
            }
            if (this.FolderType != (int)EkEnumeration.FolderType.Calendar)
            {
                validationResult.AddResult(new ValidationResult(Errors.WebCalendar_InvalidFolderType, this, "FolderType", string.Empty, null));
            }
            return validationResult.IsValid;
        }
    }

    /// <summary>Selects web calendars.</summary>
    [Serializable, DataContract]
    public class WebCalendarCriteria : Criteria<WebCalendarProperty>
    {
    }
}
