using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    [ToolboxBitmap( typeof ( DateField ), "Resources.Jallavik.bmp" )]
    [ToolboxData( "<{0}:DateField runat=server></{0}:DateField>" )]
    public class DateField : Widgets.CultureSensitiveValidatingInputBase<DateField, CoreValidationRules, System.DateTime>
    {
        public DateField()
        {
            var validator = new Core.Validation.DateRule();
            // The rule asks this field for its culture so validation and parsing agree.
            validator.GetCultureInfoHandler = GetCultureInfoHandler;
            DefaultValidationRule = validator;
        }

        /// <summary>  
        /// Default template for the control.
        /// </summary>
        [Browsable( false )]
        [EditorBrowsable( EditorBrowsableState.Never )]
        protected override String DefaultTemplate
        {
            get
            {
                return "DateField.ascx";
            }
        }

        public override DateTime Value
        {
            get
            {
                DateTime value = DateTime.MinValue;
                // Parses with OverrideDefaultCulture; empty or unparseable text gives
                // DateTime.MinValue, without touching Text.
                if (!String.IsNullOrEmpty( Text ) && DateTime.TryParse( Text, OverrideDefaultCulture, DateTimeStyles.None, out value )) {
                    return value;
                }

                return DateTime.MinValue;
            }
            set
            {
                // Writes the date with two-digit day and month, e.g. "d/M/yyyy" becomes
                // "dd/MM/yyyy", so 3 March is "03/03/yyyy".
                Text = value.ToString( GetPaddedShortDataFormatter(), OverrideDefaultCulture );
            }
        }

        /// <summary>
        /// This is a workaround because there does not seem to be a clientside way to return the shortdateformat in a format that datepicker / momentjs will use for dates below 10.
        /// </summary>
        protected String GetPaddedShortDataFormatter()
        {
            // Splits the override culture's short date pattern on the first character of the
            // override culture's separator, then joins with that culture's full separator.
            var shortDatePattern = OverrideDefaultCulture.DateTimeFormat.ShortDatePattern.Split( OverrideDefaultCulture.DateTimeFormat.DateSeparator[0] );
            String formatter = String.Empty;
            for (int i = 0; i < shortDatePattern.Length; i++)
            {
                // Only lone "d" and "M" segments are widened; "yyyy" and already padded parts stay
                // as they are.
                if (shortDatePattern[i] == "d")
                {
                    shortDatePattern[i] = "dd";
                }
                else if (shortDatePattern[i] == "M")
                {
                    shortDatePattern[i] = "MM";
                }
                if (formatter.Length > 0) formatter += OverrideDefaultCulture.DateTimeFormat.DateSeparator;
                formatter += shortDatePattern[i];
            }

            return formatter;
        }
    }
}
