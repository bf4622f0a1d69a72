using System;

namespace Jallavik.Cms.Interfaces.UI
{
    /// <summary>
    /// Build a datepicker to the required specifications
    /// </summary>
    public interface IDatepicker
    {
        /// <summary>
        /// Return the datepicker as a string
        /// </summary>
        /// <param name="formId">Id of the form</param>
        /// <param name="value">Value of the datepicker</param>
        /// <param name="isRequired">Required flag</param>
        /// <param name="enabled">Enabled flag</param>
        /// <param name="minDate">Minimum date</param>
        /// <param name="maxDate">Maximum date</param>
        string ToString(string formId, DateTime value,bool isRequired,bool enabled,DateTime minDate,DateTime maxDate);

        /// <summary>
        /// Set the language of the datepicker display
        /// </summary>
        /// <param name="languageId">Language Id</param>
        void SetCulture(int languageId);

        /// <summary>
        /// Set the datepicker value
        /// </summary>
        /// <param name="value">Datepicker value</param>
        void SetValue(string value);
    }
}
