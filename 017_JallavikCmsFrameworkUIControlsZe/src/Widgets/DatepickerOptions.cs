namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
    using Newtonsoft.Json;
    using System.Collections.Generic;
    using System.ComponentModel;

    /// <summary>
    /// The constructor values match the DefaultValue attributes, so each such property keeps its
    /// declared default until it is changed.
    /// </summary>
    public class DatepickerOptions : WidgetPropertiesBase
    {
        public DatepickerOptions()
        {
            // The true default here is overridden to false by SetInitializationScript on every
            // render.
            this.ConstrainInput = true;
            this.StepMonths = 1;
            this.ShowCurrentAtPos = 0;
            this.NumberOfMonths = 1;
        }
        /* Editor Parameters */

        /// <summary>
        /// Gets or sets if set to true, the date picker will be initially displayed disabled.
        /// </summary>
        [JsonProperty(PropertyName = "disabled")]
        [DefaultValue(false)]
        public bool Disabled { get; set; }

        /// <summary>
        /// Gets or sets a jQuery selector, element or jQuery object, specifying another field to alt a date into, in addition 
        /// to the input. As an example, this could be used for an alternate field that is hidden from the user or a hidden HTML5 date field.
        /// </summary>
        [JsonProperty(PropertyName = "altField")]
        [DefaultValue(null)]
        public string AltField { get; set; }

        /// <summary>
        /// Gets or sets A Date or a string in the current dateFormat specifying the format for an an alternate field 
        /// (option altField). This allows one date format to be shown to the user for selection purposes, while a different format 
        /// is actually sent behind the scenes. 
        /// </summary>
        [JsonProperty(PropertyName = "altFormat")]
        [DefaultValue(null)]
        public string AltFormat { get; set; }

        /// <summary>
        /// Gets or sets the text to display after each date field, e.g., to show the required format.
        /// </summary>
        [JsonProperty(PropertyName = "appendText")]
        [DefaultValue(null)]
        public string AppendText { get; set; }

        /// <summary>
        /// Gets or sets whether to automatically resize the input field (using the dateFormat as a mask.)
        /// </summary>
        [JsonProperty(PropertyName = "autoSize")]
        [DefaultValue(false)]
        public bool AutoSize { get; set; }

        /// <summary>
        /// Gets or sets the URL for the popup button image. If set, buttonText becomes the alt value and is not directly displayed.
        /// </summary>
        [JsonProperty(PropertyName = "buttonImage")]
        [DefaultValue(null)]
        public string ButtonImage { get; set; }

        /// <summary>
        /// Gets or sets whether the button image should be rendered by itself instead of inside a button element.
        /// </summary>
        [JsonProperty(PropertyName = "buttonImageOnly")]
        [DefaultValue(false)]
        public bool ButtonImageOnly { get; set; }

        /// <summary>
        /// Gets or sets the text to display on the trigger button. Use in conjunction with the showOn option set to "button" or "both".
        /// </summary>
        [JsonProperty(PropertyName = "buttonText")]
        [DefaultValue(null)]
        public string ButtonText { get; set; }

        /// <summary>
        /// Gets or sets a function that maps a date to a week of the year.
        /// </summary>
        [JsonProperty(PropertyName = "calculateWeek")]
        [DefaultValue(null)]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string CalculateWeek { get; set; }

        /// <summary>
        /// Gets or sets whether the month should be rendered as a dropdown instead of text.
        /// </summary>
        [JsonProperty(PropertyName = "changeMonth")]
        [DefaultValue(false)]
        public bool ChangeMonth { get; set; }

        /// <summary>
        /// Gets or sets whether the year should be rendered as a dropdown instead of text.
        /// </summary>
        [JsonProperty(PropertyName = "changeYear")]
        [DefaultValue(false)]
        public bool ChangeYear { get; set; }

        /// <summary>
        /// Gets or sets the text to display for the close link. Use the showButtonPanel option to display this button.
        /// </summary>
        [JsonProperty(PropertyName = "closeText")]
        [DefaultValue(null)]
        public string CloseText { get; set; }

        /// <summary>
        /// Gets or sets whether to constrain the input to the format, only allowing characters that are part of the format 
        /// and punctuation. There are issues with copying, cutting and pasting, and precise regex validation that may cause 
        /// some to prefer using false instead.
        /// </summary>
        [JsonProperty(PropertyName = "constrainInput")]
        [DefaultValue(true)]
        public bool ConstrainInput { get; set; }

        /// <summary>
        /// Gets or sets the culture to use for the datepicker 
        /// </summary>
        [JsonProperty(PropertyName = "culture")]
        [DefaultValue(null)]
        public string Culture { get; set; }

        /// <summary>
        /// Gets or sets the text to display for the current day link.
        /// </summary>
        [JsonProperty(PropertyName = "currentText")]
        [DefaultValue(null)]
        public string CurrentText { get; set; }

        /// <summary>
        /// Gets or sets he format for parsed and displayed dates.
        /// </summary>
        [JsonProperty(PropertyName = "dateFormat")]
        [DefaultValue(null)]
        public string DateFormat { get; set; }

        /// <summary>
        /// Gets or sets an array containing the long names for the days of the week.
        /// </summary>
        [JsonProperty(PropertyName = "dayNames")]
        [DefaultValue(null)]
        public List<string> DayNames { get; set; }

        /// <summary>
        /// Gets or sets an array containing the minimised names for the days of the week.
        /// </summary>
        [JsonProperty(PropertyName = "dayNamesMin")]
        [DefaultValue(null)]
        public List<string> DayNamesMin { get; set; }

        /// <summary>
        /// Gets or sets an array containing the abbreviated names for the days of the week.
        /// </summary>
        [JsonProperty(PropertyName = "dayNamesShort")]
        [DefaultValue(null)]
        public List<string> DayNamesShort { get; set; }

        /// <summary>
        /// Gets or sets the date to highlight on first opening if the field is blank. 
        /// Either a date, a number of days from today (e.g. +7) or a string of values and periods 
        /// ('y' for years, 'm' for months, 'w' for weeks, 'd' for days, e.g. '+1m +7d'), or null for today.
        /// </summary>
        [JsonProperty(PropertyName = "defaultDate")]
        [DefaultValue(null)]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string DefaultDate { get; set; }

        /// <summary>
        /// Gets or sets the speed at which the datepicker appears, it may be one of the three predefined speeds ("slow", "normal", "fast") or 
        /// the number of milliseconds to run the animation (e.g. 1000).
        /// </summary>
        [JsonProperty(PropertyName = "duration")]
        [DefaultValue(null)]
        public string Duration { get; set; }

        /// <summary>
        /// Gets or sets the first day of the week, Sunday = 0, Monday = 1, etc.
        /// </summary>
        [JsonProperty(PropertyName = "firstDay")]
        [DefaultValue(0)]
        public int FirstDay { get; set; }

        /// <summary>
        /// Gets or sets whether the "Today" (renamed to "Current" as of 1.9) button should move the current date when viewing 
        /// a different month.
        /// </summary>
        [JsonProperty(PropertyName = "gotoCurrent")]
        [DefaultValue(false)]
        public bool GoToCurrent { get; set; }

        /// <summary>
        /// Gets or sets whether to hide the previous and next links if in a different month to the one being displayed.
        /// </summary>
        [JsonProperty(PropertyName = "hideIfNoPrevNext")]
        [DefaultValue(false)]
        public bool HideIfNoPrevNext { get; set; }

        /// <summary>
        /// Gets or sets whether the date picker is in right-to-left (RTL) mode.
        /// </summary>
        [JsonProperty(PropertyName = "isRTL")]
        [DefaultValue(false)]
        public bool IsRTL { get; set; }

        /// <summary>
        /// Gets or sets the maximum selectable date.
        /// </summary>
        [JsonProperty(PropertyName = "maxDate")]
        [DefaultValue(null)]
        public string MaxDate { get; set; }

        /// <summary>
        /// Gets or sets the minimum selectable date, when a null or empty string is passed no earlier dates are selectable.
        /// </summary>
        [JsonProperty(PropertyName = "minDate")]
        [DefaultValue(null)]
        public string MinDate { get; set; }

        /// <summary>
        /// Gets or sets an array containing the full names for months in the order January to December.
        /// </summary>
        [JsonProperty(PropertyName = "monthNames")]
        [DefaultValue(null)]
        public List<string> MonthNames { get; set; }

        /// <summary>
        /// Gets or sets an array containing the minimised names for months in the order January to December.
        /// </summary>
        [JsonProperty(PropertyName = "monthNamesShort")]
        [DefaultValue(null)]
        public List<string> MonthNamesShort { get; set; }

        /// <summary>
        /// Gets or sets whether the current, previous and next link texts should be formatted as dates.
        /// </summary>
        [JsonProperty(PropertyName = "navigationAsDateFormat")]
        [DefaultValue(false)]
        public bool NavigationAsDateFormat { get; set; }

        /// <summary>
        /// Gets or sets the text to display for the next month link.
        /// </summary>
        [JsonProperty(PropertyName = "nextText")]
        [DefaultValue(null)]
        public string NextText { get; set; }

        /// <summary>
        /// Gets or sets the number of months to show at a time.
        /// </summary>
        [JsonProperty(PropertyName = "numberOfMonths")]
        [DefaultValue(1)]
        public int NumberOfMonths { get; set; }

        /// <summary>
        /// Gets or sets the text to display for the previous month link.
        /// </summary>
        [JsonProperty(PropertyName = "prevText")]
        [DefaultValue(null)]
        public string PrevText { get; set; }

        /// <summary>
        /// Gets or sets whether days in other months shown before or after the current month are selectable. 
        /// This only applies if the showOtherMonths option is set to true.
        /// </summary>
        [JsonProperty(PropertyName = "selectOtherMonths")]
        [DefaultValue(false)]
        public bool SelectOtherMonths { get; set; }

        /// <summary>
        /// Gets or sets the cutoff year for determining the century for a date (used in conjunction with dateFormat 'y').
        /// Any dates entered with a year value less than or equal to the cutoff year are considered to be in the current century, 
        /// while those greater than it are deemed to be in the previous century.
        /// </summary>
        [JsonProperty(PropertyName = "shortYearCutoff")]
        [DefaultValue(null)]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string ShortYearCutoff { get; set; }

        /// <summary>
        /// Gets or sets the name of the animation used to show and hide the datepicker.
        /// </summary>
        [JsonProperty(PropertyName = "showAnim")]
        [DefaultValue(null)]
        public string ShowAnim { get; set; }

        /// <summary>
        /// Gets or sets whether to show the button panel.
        /// </summary>
        [JsonProperty(PropertyName = "showButtonPanel")]
        [DefaultValue(false)]
        public bool ShowButtonPanel { get; set; }

        /// <summary>
        /// Gets or sets the position, starting at 0, at which the current month is shown when several months are displayed.
        /// </summary>
        [JsonProperty(PropertyName = "showCurrentAtPos")]
        [DefaultValue(0)]
        public int ShowCurrentAtPos { get; set; }

        /// <summary>
        /// Gets or sets whether to show the month after the year in the header.
        /// </summary>
        [JsonProperty(PropertyName = "showMonthAfterYear")]
        [DefaultValue(false)]
        public bool ShowMonthAfterYear { get; set; }

        /// <summary>
        /// Gets or sets when the datepicker should appear, in addition to when triggered manually by the datepicker('show') method. 
        /// If set to "focus", pop-up on focus of the associated field. If set to "button", pop-up when the button is clicked. 
        /// If set to "both", pop-up when the field receives focus or the button is clicked.
        /// </summary>
        [JsonProperty(PropertyName = "showOn")]
        [DefaultValue(null)]
        public string ShowOn { get; set; }

        /// <summary>
        /// Gets or sets the options for the showAnim animation.
        /// </summary>
        [JsonProperty(PropertyName = "showOptions")]
        [DefaultValue(null)]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string ShowOptions { get; set; }

        /// <summary>
        /// Gets or sets whether to display dates in other months (non-selectable) at the start or end of the current month. 
        /// To make these days selectable use the selectOtherMonths option.
        /// </summary>
        [JsonProperty(PropertyName = "showOtherMonths")]
        [DefaultValue(false)]
        public bool ShowOtherMonths { get; set; }

        /// <summary>
        /// Gets or sets whether to show the week of the year.
        /// </summary>
        [JsonProperty(PropertyName = "showWeek")]
        [DefaultValue(false)]
        public bool ShowWeek { get; set; }

        /// <summary>
        /// Gets or sets how many months to move when clicking the Previous/Next links.
        /// </summary>
        [JsonProperty(PropertyName = "stepMonths")]
        [DefaultValue(1)]
        public int StepMonths { get; set; }

        /// <summary>
        /// Gets or sets the text to display for the week of the year column heading.
        /// </summary>
        [JsonProperty(PropertyName = "weekHeader")]
        [DefaultValue(null)]
        public string WeekHeader { get; set; }

        /// <summary>
        /// Gets or sets the range of years displayed in the year drop-down: either relative to today's year (-nn:+nn), 
        /// relative to the currently selected year (c-nn:c+nn), absolute (nnnn:nnnn), or combinations of these formats (nnnn:-nn).
        /// </summary>
        [JsonProperty(PropertyName = "yearRange")]
        [DefaultValue(null)]
        public string YearRange { get; set; }

        /// <summary>
        /// Gets or sets text to display following the year in the datepicker header.
        /// </summary>
        [JsonProperty(PropertyName = "yearSuffix")]
        [DefaultValue(null)]
        public string YearSuffix { get; set; }
    }

}
