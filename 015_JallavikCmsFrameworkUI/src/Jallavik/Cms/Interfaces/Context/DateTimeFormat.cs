/*
 * Exposes a culture's date and time separators and patterns. It also rewrites the .NET short date
 * pattern into jQuery UI datepicker tokens, for example turning "dd/MM/yyyy" into "dd/mm/yy".
 */
using System;
using System.Linq;
using System.Globalization;

namespace Jallavik.Cms.Interfaces.Context
{
    public class DateTimeFormat
    {
        CultureInfo cultureInfo;

        public DateTimeFormat(CultureInfo cultureInfo)
        {
            this.cultureInfo = cultureInfo;
        }

        public string DateSeparator
        {
            get { return cultureInfo.DateTimeFormat.DateSeparator; }
        }

        public string jQueryUIShortDatePattern
        {
            get { 

                // Conversion runs first, and the culture-specific quoted suffixes are then
                // stripped from the converted pattern.
                string format = ConvertDateFormat(cultureInfo.DateTimeFormat.ShortDatePattern);

                //Following Removes " 'г.'" from the format, this fixes CMS400, Issue 38333
                string replaceString = " 'г.'";
                format = format.Replace(replaceString, "");
                //and this fixes the issue in NC&BG languages
                replaceString = " 'R.'";
                format = format.Replace(replaceString, "");
                return format;               
            }
        }

        public string ShortDatePattern
        {
            get { return cultureInfo.DateTimeFormat.ShortDatePattern; }
        }

        public string ShortTimePattern
        {
            get { return cultureInfo.DateTimeFormat.ShortTimePattern; }
        }

        public string TimeSeparator
        {
            get { return cultureInfo.DateTimeFormat.TimeSeparator; }
        }

        private string ConvertDateFormat(string format)
        {
            string updatedFormat = format;

            // "dddd" is replaced before "ddd"; in the other order "dddd" would become "Dd" instead
            // of "DD".
            updatedFormat = updatedFormat.Replace("dddd", "DD");
            updatedFormat = updatedFormat.Replace("ddd", "D");
            
            // Only the longest month token found is converted. Testing "MM" first would turn
            // "MMMM" into "mmmm", which is a numeric month in jQuery UI, instead of the full name
            // "MM".
            if (updatedFormat.Contains("MMMM"))
            {
                updatedFormat = updatedFormat.Replace("MMMM", "MM");
            }
            else if (updatedFormat.Contains("MMM"))
            {
                updatedFormat = updatedFormat.Replace("MMM", "M");
            }
            else if (updatedFormat.Contains("MM"))
            {
                updatedFormat = updatedFormat.Replace("MM", "mm");
            }
            else
            {
                // This branch handles single-M patterns, such as "M/d/yyyy", which become
                // "m/d/yyyy" here.
                updatedFormat = updatedFormat.Replace("M", "m");
            }
            
            // A four-digit year "yyyy" becomes "yy"; otherwise "yy" becomes "y". So "M/d/yyyy"
            // ends as "m/d/yy".
            updatedFormat = updatedFormat.Contains("yyyy") ? updatedFormat.Replace("yyyy", "yy") : updatedFormat.Replace("yy", "y");
            return updatedFormat;
        }       
    }
}
