/*
 * Builds the HTML for a date, time or date-time picker field: hidden inputs holding the value in
 * server format and in ISO form, optional hidden inputs for its parts, a span showing the value in
 * the client culture, and, when editable, select and clear icons that call client script. The
 * constructor takes the client culture from the request's ContentLanguage and clones the current
 * thread format as the server format. Callers set targetDate, ids and flags, then call one of the
 * three display methods; all go through displayCultureDateTimeImpl, which resolves the ids first
 * so the inputs and icon handlers name the same elements.
 */
namespace Jallavik.Cms.Contracts.Forms {
    using System;
    using System.Globalization;
    using System.Runtime.CompilerServices;
    using Jallavik.Cms.Common;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;

    [Serializable]
    public class EkDTSelector
    {
        /// <summary>
        /// Supplies ContentLanguage for the client culture, WorkAreaDateFormat for the span's short
        /// or long pattern, and ApplicationPath for icon URLs and the picker call.
        /// </summary>
        private EkRequestInformation m_RequestInfo;
        private string m_formName = "0";
        /// <summary>
        /// Element name and span id start empty and are filled by UpdateIDs at render time, either
        /// from the caller or from RandomId.
        /// </summary>
        private string m_formElement = "";
        private string m_spanId = "";
        private string m_strSpanAttributes = "";
        private DateTime m_targetDate;
        /// <summary>
        /// True until a name or id is given through a property or a display-method argument; once
        /// false, every later render reuses that name or id.
        /// </summary>
        private bool m_bAutoGenElemName = true;
        private bool m_bAutoGenSpanID = true;
        private bool m_extendedMeta;
        private int m_validationType;
        private CultureInfo m_culture;
        /// <summary>
        /// Shown in the span and passed to the clear handler when no date is set; the constructor
        /// replaces this default with the localized message.
        /// </summary>
        private string m_noDateMessage = "[None]";
        /// <summary>
        /// Client format drives the visible span text and server format drives the hidden input
        /// value, so the two can differ for the same date.
        /// </summary>
        private DateTimeFormatInfo m_ClientFormat = new DateTimeFormatInfo();
        private DateTimeFormatInfo m_ServerFormat = new DateTimeFormatInfo();
        private EkMessageHelper m_cMsg;
        private string m_ErrString;

        public EkDTSelector(EkRequestInformation ReqInfo)
        {
            // Any failure in construction, including one from the message helper, is rethrown as a
            // plain Exception carrying only the original message.
            try
            {
                this.m_RequestInfo = ReqInfo;
                // Clone gives a writable copy, so the Server* setters change this selector only
                // and not the thread's current culture format.
                this.m_ServerFormat = (DateTimeFormatInfo)DateTimeFormatInfo.CurrentInfo.Clone();
                // Any failure converting ContentLanguage to a culture id or building that culture
                // falls back to culture 0x409 instead of failing the constructor.
                try
                {
                    this.m_culture = new CultureInfo(Convert.ToInt32(this.m_RequestInfo.ContentLanguage), false);
                }
                catch
                {
                    this.m_culture = new CultureInfo(0x409, false);
                }
                // The culture was built here without user overrides, so its format object is
                // writable and the Client* setters edit it in place.
                this.m_ClientFormat = this.m_culture.DateTimeFormat;
                this.m_cMsg = new EkMessageHelper(ReqInfo);
                this.m_noDateMessage = this.m_cMsg.GetMessage("dtselect: no date");
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }

        /// <summary>
        /// Server separators and patterns affect only the hidden input value;
        /// ServerShortDatePattern and ServerShortTimePattern shape the "d", "t" and "g" outputs.
        /// </summary>
        public string ServerTimeSeparator
        {
            get
            {
                return this.m_ServerFormat.TimeSeparator;
            }
            set
            {
                this.m_ServerFormat.TimeSeparator = value;
            }
        }

        public string ServerDateSeparator
        {
            get
            {
                return this.m_ServerFormat.DateSeparator;
            }
            set
            {
                this.m_ServerFormat.DateSeparator = value;
            }
        }

        /// <summary>
        /// Client settings shape the span text; ClientLongDatePattern is used only when
        /// WorkAreaDateFormat is not "short".
        /// </summary>
        public string ClientTimeSeparator
        {
            get
            {
                return this.m_ClientFormat.TimeSeparator;
            }
            set
            {
                this.m_ClientFormat.TimeSeparator = value;
            }
        }

        public string ClientDateSeparator
        {
            get
            {
                return this.m_ClientFormat.DateSeparator;
            }
            set
            {
                this.m_ClientFormat.DateSeparator = value;
            }
        }

        public string ClientShortDatePattern
        {
            get
            {
                return this.m_ClientFormat.ShortDatePattern;
            }
            set
            {
                this.m_ClientFormat.ShortDatePattern = value;
            }
        }

        public string ClientLongDatePattern
        {
            get
            {
                return this.m_ClientFormat.LongDatePattern;
            }
            set
            {
                this.m_ClientFormat.LongDatePattern = value;
            }
        }

        public string ClientShortTimePattern
        {
            get
            {
                return this.m_ClientFormat.ShortTimePattern;
            }
            set
            {
                this.m_ClientFormat.ShortTimePattern = value;
            }
        }

        public string ClientLongTimePattern
        {
            get
            {
                return this.m_ClientFormat.LongTimePattern;
            }
            set
            {
                this.m_ClientFormat.LongTimePattern = value;
            }
        }

        public string ServerShortDatePattern
        {
            get
            {
                return this.m_ServerFormat.ShortDatePattern;
            }
            set
            {
                this.m_ServerFormat.ShortDatePattern = value;
            }
        }

        public string ServerShortTimePattern
        {
            get
            {
                return this.m_ServerFormat.ShortTimePattern;
            }
            set
            {
                this.m_ServerFormat.ShortTimePattern = value;
            }
        }

        /// <summary>
        /// Setting this rebuilds the client culture and both formats, discarding separators or
        /// patterns set earlier, so set it before customizing them; unlike the constructor, an
        /// unusable ContentLanguage throws here.
        /// </summary>
        public EkRequestInformation RequestInfo
        {
            get
            {
                return this.m_RequestInfo;
            }
            set
            {
                this.m_RequestInfo = value;
                this.m_culture = new CultureInfo(Convert.ToInt32(this.m_RequestInfo.ContentLanguage), false);
                this.m_ClientFormat = this.m_culture.DateTimeFormat;
                this.m_ServerFormat = (DateTimeFormatInfo)DateTimeFormatInfo.CurrentInfo.Clone();
            }
        }

        public string formName
        {
            get
            {
                return this.m_formName;
            }
            set
            {
                this.m_formName = value;
            }
        }

        /// <summary>
        /// Setting the name turns off auto-generation, so UpdateIDs keeps it across renders unless
        /// a display call passes another name.
        /// </summary>
        public string formElement
        {
            get
            {
                return this.m_formElement;
            }
            set
            {
                this.m_formElement = value;
                this.m_bAutoGenElemName = false;
            }
        }

        public string spanId
        {
            get
            {
                return this.m_spanId;
            }
            set
            {
                this.m_spanId = value;
                this.m_bAutoGenSpanID = false;
            }
        }

        public string SpanAttributes
        {
            get
            {
                return this.m_strSpanAttributes;
            }
            set
            {
                this.m_strSpanAttributes = value;
            }
        }

        /// <summary>
        /// Stored rounded to the nearest five minutes, e.g. 10:11 becomes 10:10 and 10:12 becomes
        /// 10:15; DateTime.MinValue stays unchanged, which keeps the no-date checks working.
        /// </summary>
        public DateTime targetDate
        {
            get
            {
                return this.m_targetDate;
            }
            set
            {
                this.m_targetDate = this.RoundMinutes(value, 5);
            }
        }

        public bool extendedMeta
        {
            get
            {
                return this.m_extendedMeta;
            }
            set
            {
                this.m_extendedMeta = value;
            }
        }

        public int ValidationType
        {
            get
            {
                return this.m_validationType;
            }
            set
            {
                this.m_validationType = value;
            }
        }

        /// <summary>
        /// Rounds the minute to a multiple of minuteIncrement using integer halving: with 5,
        /// remainders 0 and 1 round down and 2 to 4 round up. Seconds are untouched and the carry
        /// crosses hours and days, so 23:58 becomes 00:00 of the next day. An increment above 59
        /// throws, and zero fails on the modulo; both surface with the method tag prefixed.
        /// </summary>
        public DateTime RoundMinutes(DateTime dateToRound, int minuteIncrement)
        {
            try
            {
                if (minuteIncrement > 0x3b)
                {
                    throw new Exception("You can not round a minute to a number greater than 59");
                }
                int remainder = dateToRound.Minute;
                remainder = dateToRound.Minute % minuteIncrement;
                if (remainder < (minuteIncrement / 2))
                {
                    dateToRound = dateToRound.AddMinutes((double)(remainder * -1));
                }
                else
                {
                    dateToRound = dateToRound.AddMinutes((double)(minuteIncrement - remainder));
                }
                return dateToRound;
            }
            catch (Exception ex)
            {
                throw new Exception("[EkDtSelector->pRoundMinutes] " + ex.Message);
            }
        }

        public string displayCultureDate(bool isEditable, string inSpanID = "", string inFormElemName = "")
        {
            return this.displayCultureDateTimeImpl(isEditable, inSpanID, inFormElemName, true, false);
        }

        public string displayCultureTime(bool isEditable, string inSpanID = "", string inFormElemName = "")
        {
            return this.displayCultureDateTimeImpl(isEditable, inSpanID, inFormElemName, false, true);
        }

        public string displayCultureDateTime(bool isEditable, string inSpanID = "", string inFormElemName = "")
        {
            return this.displayCultureDateTimeImpl(isEditable, inSpanID, inFormElemName, true, true);
        }

        /// <summary>
        /// Builds the markup in a fixed order: resolve ids, hidden value inputs, visible span, then
        /// icons. The ids must be settled first because every later piece, including the icon
        /// script, embeds m_formElement and m_spanId.
        /// </summary>
        private string displayCultureDateTimeImpl(bool isEditable, string inSpanID, string inFormElemName, bool IncludeDate, bool IncludeTime)
        {
            string html = null;
            string format = null;
            bool shortFormat = false;
            html = "";
            // The span id "add_event" is ignored like an empty one, so the existing id or a fresh
            // random one is used instead.
            if (Operators.CompareString(inSpanID, "add_event", false) == 0)
            {
                this.UpdateIDs("", inFormElemName);
            }
            else
            {
                this.UpdateIDs(inSpanID, inFormElemName);
            }
            // MinValue means no date: the same inputs are written with empty values, and the span
            // later shows the no-date message.
            if (this.m_targetDate == DateTime.MinValue)
            {
                // The ekv attribute carries the validation type; a positive type also adds the
                // redvalidation class.
                html = html + "<input ekv=\"" + Convert.ToString(this.m_validationType) + "\" type=\"hidden\" name=\"" + this.m_formElement + "\" id=\"" + this.m_formElement + "\" value=\"\" ";
                if (this.m_validationType > 0)
                {
                    html = html + "class=\"redvalidation\"";
                }
                html = html + "/>\r\n";
                // The _iso companion input holds the date as yyyy-MM-dd text, or stays empty when
                // there is no date.
                html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_iso\" id=\"" + this.m_formElement + "_iso\" value=\"\" />\r\n";
                // Extended meta adds separate inputs for day of week, day, month and year when the
                // date is included, and for hour and minute when the time is included.
                if (this.m_extendedMeta)
                {
                    if (IncludeDate)
                    {
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_dow\" id=\"" + this.m_formElement + "_dow\" value=\"\" />";
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_dom\" id=\"" + this.m_formElement + "_dom\" value=\"\" />";
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_monum\" id=\"" + this.m_formElement + "_monum\" value=\"\" />";
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_yrnum\" id=\"" + this.m_formElement + "_yrnum\" value=\"\" />";
                    }
                    if (IncludeTime)
                    {
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_hr\" id=\"" + this.m_formElement + "_hr\" value=\"\" />";
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_mi\" id=\"" + this.m_formElement + "_mi\" value=\"\" />\r\n";
                    }
                }
            }
            else
            {
                // The hidden value uses standard patterns with the server format: "d" for date
                // only, "t" for time only, "g" for both.
                if (IncludeDate & !IncludeTime)
                {
                    format = "d";
                }
                else if (IncludeTime & !IncludeDate)
                {
                    format = "t";
                }
                else
                {
                    format = "g";
                }
                html = html + "<input ekv=\"" + Convert.ToString(this.m_validationType) + "\" type=\"hidden\" name=\"" + this.m_formElement + "\" id=\"" + this.m_formElement + "\" value=\"" + this.m_targetDate.ToString(format, this.m_ServerFormat) + "\" ";
                if (this.m_validationType > 0)
                {
                    html = html + "class=\"redvalidation\"";
                }
                html = html + "/>\r\n";
                // The ISO value is always date only, even for a time-only selector, and is built
                // from the unpadded numeric parts that FormatDateISO8601 pads.
                html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_iso\" id=\"" + this.m_formElement + "_iso\" value=\"" + this.FormatDateISO8601(this.m_targetDate.Year.ToString(), this.m_targetDate.Month.ToString(), this.m_targetDate.Day.ToString()) + "\" />\r\n";
                if (this.m_extendedMeta)
                {
                    if (IncludeDate)
                    {
                        // DayOfWeek.ToString writes the enum name, such as Monday, not a number.
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_dow\" id=\"" + this.m_formElement + "_dow\" value=\"" + this.m_targetDate.DayOfWeek.ToString() + "\" />";
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_dom\" id=\"" + this.m_formElement + "_dom\" value=\"" + this.m_targetDate.Day.ToString() + "\" />";
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_monum\" id=\"" + this.m_formElement + "_monum\" value=\"" + this.m_targetDate.Month.ToString() + "\" />";
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_yrnum\" id=\"" + this.m_formElement + "_yrnum\" value=\"" + this.m_targetDate.Year.ToString() + "\" />";
                    }
                    if (IncludeTime)
                    {
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_hr\" id=\"" + this.m_formElement + "_hr\" value=\"" + this.m_targetDate.Hour.ToString() + "\" />";
                        html = html + "<input type=\"hidden\" name=\"" + this.m_formElement + "_mi\" id=\"" + this.m_formElement + "_mi\" value=\"" + this.m_targetDate.Minute.ToString() + "\" />\r\n";
                    }
                }
            }
            // SpanAttributes is inserted as given after one space, so it must already be valid
            // attribute markup.
            html = html + "&#160;<span class=\"dateClass jallavikTextSmall\" id=\"" + this.m_spanId + "\"";
            if (this.m_strSpanAttributes.Length > 0)
            {
                html = html + " " + this.m_strSpanAttributes;
            }
            html = html + ">";
            // A WorkAreaDateFormat of "short" in any letter case picks "d" or "g"; anything else
            // picks the long "D" or "f"; time only always uses "t".
            shortFormat = Strings.LCase(this.m_RequestInfo.WorkAreaDateFormat) == "short";
            if (IncludeDate & !IncludeTime)
            {
                format = shortFormat ? "d" : "D";
            }
            else if (IncludeTime & !IncludeDate)
            {
                format = "t";
            }
            else
            {
                format = shortFormat ? "g" : "f";
            }
            if (this.m_targetDate == DateTime.MinValue)
            {
                html = html + this.m_noDateMessage;
            }
            else
            {
                html = html + this.m_targetDate.ToString(format, this.m_ClientFormat);
            }
            html = html + "</span>&#160;";
            // Icons appear only when editable; date only maps to "date", time only to "time", and
            // any other flag pair to "datetime".
            if (isEditable)
            {
                if (IncludeDate & !IncludeTime)
                {
                    html = html + this.selectorIcon("date");
                }
                else if (IncludeTime & !IncludeDate)
                {
                    html = html + this.selectorIcon("time");
                }
                else
                {
                    html = html + this.selectorIcon("datetime");
                }
            }
            return html;
        }

        /// <summary>
        /// Pads the year to four digits in a loop and the month and day to two, e.g. parts 987, 3
        /// and 5 give 0987-03-05; longer parts are kept as they are.
        /// </summary>
        private string FormatDateISO8601(string year, string month, string day)
        {
            string yearText = Convert.ToString(year);
            string monthText = Convert.ToString(month);
            string dayText = Convert.ToString(day);
            for (; Strings.Len(yearText) < 4; yearText = ("0" + yearText))
            {
            }
            if (Strings.Len(monthText) < 2)
            {
                monthText = "0" + monthText;
            }
            if (Strings.Len(dayText) < 2)
            {
                dayText = "0" + dayText;
            }
            return yearText + "-" + monthText + "-" + dayText;
        }

        /// <summary>
        /// Returns two img tags, select then clear, both reading m_formElement and m_spanId, so it
        /// must run after UpdateIDs. The select handler passes the picker type, the current hidden
        /// value, the span id, the form id, the element name and the application path to
        /// openDTselector.
        /// </summary>
        private string selectorIcon(string type)
        {
            string html = null;
            string selectHandler = null;
            string clearHandler = null;
            string selectIcon = null;
            string selectMessageKey = null;
            string clearIcon = null;
            string clearMessageKey = null;
            html = "";
            selectHandler = " onclick=\"openDTselector('" + type + "', getFormElement(this)." + this.m_formElement + ".value, '" + this.m_spanId + "', obtainFormID(getFormElement(this)), '" + this.m_formElement + "', '" + this.m_RequestInfo.ApplicationPath + "');\" ";
            // The no-date message sits inside a single-quoted script string, so its apostrophes
            // are backslash-escaped; other characters are inserted as given.
            clearHandler = " onclick=\"var oForm = getFormElement(this); clearDTvalue(oForm." + this.m_formElement + ", '" + this.m_spanId + "', '" + this.m_noDateMessage.Replace("'", @"\'") + "');";
            // With extended meta, the clear handler also blanks the part inputs that were
            // rendered: "time" skips the date parts, "date" skips the time parts, and "datetime"
            // blanks all six.
            if (this.m_extendedMeta)
            {
                if (Operators.CompareString(type, "time", false) != 0)
                {
                    clearHandler = clearHandler + " oForm." + this.m_formElement + "_dow.value = '';";
                    clearHandler = clearHandler + " oForm." + this.m_formElement + "_dom.value = '';";
                    clearHandler = clearHandler + " oForm." + this.m_formElement + "_monum.value = '';";
                    clearHandler = clearHandler + " oForm." + this.m_formElement + "_yrnum.value = '';";
                }
                if (Operators.CompareString(type, "date", false) != 0)
                {
                    clearHandler = clearHandler + " oForm." + this.m_formElement + "_hr.value = '';";
                    clearHandler = clearHandler + " oForm." + this.m_formElement + "_mi.value = '';";
                }
            }
            clearHandler = clearHandler + "\"";
            // Any type other than "date" or "time" gets the date-time icons and message keys.
            switch (type)
            {
                case "date":
                    selectIcon = "images/ui/icons/calendar.png";
                    selectMessageKey = "dtselect: date";
                    clearIcon = "images/ui/icons/calendarDelete.png";
                    clearMessageKey = "dtselect: del date";
                    break;

                case "time":
                    selectIcon = "images/ui/icons/clock.png";
                    selectMessageKey = "dtselect: time";
                    clearIcon = "images/ui/icons/clockDelete.png";
                    clearMessageKey = "dtselect: del time";
                    break;

                default:
                    selectIcon = "images/ui/icons/calendarAdd.png ";
                    selectMessageKey = "dtselect: datetime";
                    clearIcon = "images/ui/icons/calendarDelete.png";
                    clearMessageKey = "dtselect: del datetime";
                    break;
            }
            // Icon paths are relative to ApplicationPath, and each localized message fills both
            // title and alt.
            html = html + "<img src=\"" + this.m_RequestInfo.ApplicationPath + selectIcon + "\" title=\"" + this.m_cMsg.GetMessage(selectMessageKey) + "\" align=\"absmiddle\" alt=\"" + this.m_cMsg.GetMessage(selectMessageKey) + "\" style=\"cursor:pointer;\" " + selectHandler + " />";
            return (html + "&#160;<img src=\"" + this.m_RequestInfo.ApplicationPath + clearIcon + "\" title=\"" + this.m_cMsg.GetMessage(clearMessageKey) + "\" align=\"absmiddle\" alt=\"" + this.m_cMsg.GetMessage(clearMessageKey) + "\" style=\"cursor:pointer;\" " + clearHandler + " />");
        }

        private void UpdateIDs(string inSpanID, string inFormElemID)
        {
            if (!((inSpanID == null) || (inSpanID.Length <= 0)))
            {
                this.m_spanId = inSpanID;
                this.m_bAutoGenSpanID = false;
            }
            if (this.m_bAutoGenSpanID)
            {
                this.m_spanId = this.RandomId();
            }
            if (!((inFormElemID == null) || (inFormElemID.Length <= 0)))
            {
                this.m_formElement = inFormElemID;
                this.m_bAutoGenElemName = false;
            }
            if (this.m_bAutoGenElemName)
            {
                this.m_formElement = this.RandomId();
            }
        }

        private string RandomId()
        {
            // Reseeds from the seconds-since-midnight timer, then scales the Rnd value in [0,1)
            // and writes it as uppercase hex after "ID"; e.g. 0.5 gives 839808, hence "IDCD080".
            Microsoft.VisualBasic.VBMath.Randomize(DateAndTime.Timer);
            return ("ID" + Conversion.Hex(Convert.ToInt64(Microsoft.VisualBasic.VBMath.Rnd() * 1.679616E+06f)).ToString());
        }
    }
}
