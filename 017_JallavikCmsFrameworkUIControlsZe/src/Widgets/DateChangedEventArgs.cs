namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;

    /// <summary>
    /// Date Changed Event Arguments
    /// </summary>
    public class DateChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="date">Date value.</param>
        public DateChangedEventArgs(string date)
        {
            // The date is held as the string it was passed and is not parsed or checked, so its
            // format is up to the control that raises the event.
            this.Date = date;
        }

        /// <summary>
        /// Gets or sets the Date property.
        /// </summary>
        public string Date { get; set; }
    }
}
