namespace Jallavik.Cms.Content.Calendar.EventPersistence {
    using System;
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="", IsNullable=false)]
    public class root {
        
        private string locationField;
        
        private string startTimeField;

        private string durationField;

        private string endTimeField;
        
        private string isAllDayField;
        
        private string isRecurringField;

        private string deleteOnExpireField;
        
        private string eventLinkField;
        
        private System.Xml.XmlNode descriptionField;
        private string displayTitleField;

        private string originalStartField;

        private string originalTimeZoneField;

        private string isVarianceField;

        private string isCancelledField;

        private rootRecurrence[] recurrenceField;

        private System.Xml.XmlElement[] extensionsField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string StartTime {
            get {
                return this.startTimeField;
            }
            set {
                this.startTimeField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string EndTime {
            get {
                return this.endTimeField;
            }
            set {
                this.endTimeField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Duration {
            get {
                return this.durationField;
            }
            set {
                this.durationField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DisplayTitle {
            get {
                return this.displayTitleField;
            }
            set {
                this.displayTitleField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Location {
            get {
                return this.locationField;
            }
            set {
                this.locationField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string IsAllDay {
            get {
                return this.isAllDayField;
            }
            set {
                this.isAllDayField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string IsRecurring {
            get {
                return this.isRecurringField;
            }
            set {
                this.isRecurringField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DeleteOnExpire {
            get {
                return this.deleteOnExpireField;
            }
            set {
                this.deleteOnExpireField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string EventLink {
            get {
                return this.eventLinkField;
            }
            set {
                this.eventLinkField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public System.Xml.XmlNode Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
            }
        }
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string DescriptionText
        {
            get
            {
                return (this.descriptionField == null) ? "" : this.descriptionField.Value;
            }
            set
            {
                System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
                this.descriptionField = doc.CreateCDataSection(value);
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Recurrence", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public rootRecurrence[] Recurrence {
            get {
                return this.recurrenceField;
            }
            set {
                this.recurrenceField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string IsVariance {
            get {
                return this.isVarianceField;
            }
            set {
                this.isVarianceField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string IsCancelled {
            get {
                return this.isCancelledField;
            }
            set {
                this.isCancelledField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string OriginalStart {
            get {
                return this.originalStartField;
            }
            set {
                this.originalStartField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string OriginalTimeZone {
            get {
                return this.originalTimeZoneField;
            }
            set {
                this.originalTimeZoneField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAnyElementAttribute()]
        public System.Xml.XmlElement[] Extensions {
            get {
                return this.extensionsField;
            }
            set {
                this.extensionsField = value;
            }
        }

        private root()
        {
        }

        private static XmlSerializer rootSerializer = new XmlSerializer(typeof(root));
        private static bool GetBool(object value)
        {
            int valueInt;
            bool valueBool;

            if ((null == value)
                || (System.DBNull.Value.Equals(value))
                || (value.Equals(string.Empty)))
            {
                return false;
            }

            if (Boolean.TryParse(value.ToString(), out valueBool))
            {
                return valueBool;
            }
            else
            {
                return (int.TryParse(value.ToString(), out valueInt)) && (valueInt > 0);
            }
        }
        public static string GetEventDataXml(Jallavik.Cms.Common.Calendar.WebEventData eventData)
        {
                root RootNode = new root();
                RootNode.Populate(eventData);

                System.IO.MemoryStream stream = new System.IO.MemoryStream();

                System.Xml.XmlWriterSettings settings = new System.Xml.XmlWriterSettings();
                settings.OmitXmlDeclaration = true;
                using (System.Xml.XmlWriter writer = System.Xml.XmlWriter.Create(stream, settings))
                {
                    rootSerializer.Serialize(writer, RootNode);
                }

                stream.Flush();
                stream.Position = 0;
                return new System.IO.StreamReader(stream).ReadToEnd();
        }

        public static void LoadEventDataFromXml(Jallavik.Cms.Common.Calendar.WebEventData eventData)
        {
            var reader = new System.Xml.XmlTextReader(eventData.Html, System.Xml.XmlNodeType.Document, null);
            reader.XmlResolver = null;
            var EventData = (root)rootSerializer.Deserialize(reader);
            EventData.LoadEvent(eventData);
        }

        private void Populate(Jallavik.Cms.Common.Calendar.WebEventData eventData)
        {
            this.DisplayTitle = eventData.DisplayTitle;
            this.DescriptionText = eventData.Description;
            this.Location = eventData.Location;

            this.StartTime = eventData.EventStartUtc.ToString("s");
            this.EndTime = eventData.EventEndUtc.ToString("s");
            this.Duration = eventData.Duration.ToString();
            this.IsAllDay = eventData.IsAllDay.ToString();
            this.IsVariance = eventData.IsVariance.ToString();
            this.IsCancelled = eventData.IsCancelled.ToString();
            this.OriginalStart = eventData.OriginalStartUtc.ToString("s");

            this.DisplayTitle = eventData.DisplayTitle;
            this.OriginalTimeZone = eventData.CurrentTimeZone.StandardName;

            this.Recurrence = new rootRecurrence[1];
            this.Recurrence[0] = new rootRecurrence();
            this.Recurrence[0].RecurrenceType = ((int)eventData.Recurrence.RecurrenceType).ToString();
            this.Recurrence[0].RecurrenceEndDate = eventData.Recurrence.EndDateUtc.ToString("s");
            this.Recurrence[0].OriginatingTimeZone = eventData.CurrentTimeZone.StandardName;

            switch (eventData.Recurrence.RecurrenceType)
            {
                case Jallavik.Cms.Common.RecurrenceType.Daily:
                    this.Recurrence[0].ReoccursDaily = new rootRecurrenceReoccursDaily[1];
                    this.Recurrence[0].ReoccursDaily[0] = new rootRecurrenceReoccursDaily();
                    this.Recurrence[0].ReoccursDaily[0].Multiple = ((int)eventData.Recurrence.RecurrenceMultiple).ToString();
                    this.Recurrence[0].ReoccursDaily[0].numOccurences = ((int)eventData.Recurrence.Intervals).ToString();

                    var daysDailyList = new System.Collections.Generic.List<rootRecurrenceReoccursDailyDaysOfWeek>();
                    var daysDaily = new rootRecurrenceReoccursDailyDaysOfWeek();
                    switch (eventData.Recurrence.Days)
                    {
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekdays:
                            daysDaily.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekdays).ToString();
                            daysDailyList.Add(daysDaily);
                            break;
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekends:
                            daysDaily.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekends).ToString();
                            daysDailyList.Add(daysDaily);
                            break;
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.All:
                            daysDaily.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.All).ToString();
                            daysDailyList.Add(daysDaily);
                            break;
                    }
                    if (daysDailyList.Count == 0)
                    {
                        foreach (Jallavik.Cms.Common.RecurrenceDaysOfWeek value in System.Enum.GetValues(typeof(Jallavik.Cms.Common.RecurrenceDaysOfWeek)))
                        {
                            if ((value != Cms.Common.RecurrenceDaysOfWeek.NoDays)
                                && ((value & eventData.Recurrence.Days) == value))
                            {
                                var day = new rootRecurrenceReoccursDailyDaysOfWeek();
                                day.Value = ((int)value).ToString();
                                daysDailyList.Add(day);
                            }
                        }
                    }
                    this.Recurrence[0].ReoccursDaily[0].DaysOfWeek = new rootRecurrenceReoccursDailyDaysOfWeek[daysDailyList.Count];
                    daysDailyList.CopyTo(this.Recurrence[0].ReoccursDaily[0].DaysOfWeek);
                    break;

                case Jallavik.Cms.Common.RecurrenceType.Weekly:
                    this.Recurrence[0].ReoccursWeekly = new rootRecurrenceReoccursWeekly[1];
                    this.Recurrence[0].ReoccursWeekly[0] = new rootRecurrenceReoccursWeekly();
                    this.Recurrence[0].ReoccursWeekly[0].numOccurences = ((int)eventData.Recurrence.Intervals).ToString();
                    this.Recurrence[0].ReoccursWeekly[0].Multiple = ((int)eventData.Recurrence.RecurrenceMultiple).ToString();

                    var daysWeeklyList = new System.Collections.Generic.List<rootRecurrenceReoccursWeeklyDaysOfWeek>();
                    var daysWeekly = new rootRecurrenceReoccursWeeklyDaysOfWeek();
                    switch (eventData.Recurrence.Days)
                    {
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekdays:
                            daysWeekly.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekdays).ToString();
                            daysWeeklyList.Add(daysWeekly);
                            break;
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekends:
                            daysWeekly.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekends).ToString();
                            daysWeeklyList.Add(daysWeekly);
                            break;
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.All:
                            daysWeekly.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.All).ToString();
                            daysWeeklyList.Add(daysWeekly);
                            break;
                    }
                    if (daysWeeklyList.Count == 0)
                    {
                        foreach (Jallavik.Cms.Common.RecurrenceDaysOfWeek value in System.Enum.GetValues(typeof(Jallavik.Cms.Common.RecurrenceDaysOfWeek)))
                        {
                            if ((value != Cms.Common.RecurrenceDaysOfWeek.NoDays)
                                && ((value & eventData.Recurrence.Days) == value))
                            {
                                var day = new rootRecurrenceReoccursWeeklyDaysOfWeek();
                                day.Value = ((int)value).ToString();
                                daysWeeklyList.Add(day);
                            }
                        }
                    }
                    this.Recurrence[0].ReoccursWeekly[0].DaysOfWeek = new rootRecurrenceReoccursWeeklyDaysOfWeek[daysWeeklyList.Count];
                    daysWeeklyList.CopyTo(this.Recurrence[0].ReoccursWeekly[0].DaysOfWeek);
                    break;
                case Jallavik.Cms.Common.RecurrenceType.MonthlyByDate:
                case Jallavik.Cms.Common.RecurrenceType.MonthlyByDay:

                    this.Recurrence[0].ReoccursMonthly = new rootRecurrenceReoccursMonthly[1];
                    this.Recurrence[0].ReoccursMonthly[0] = new rootRecurrenceReoccursMonthly();
                    this.Recurrence[0].ReoccursMonthly[0].numOccurences = ((int)eventData.Recurrence.Intervals).ToString();
                    this.Recurrence[0].ReoccursMonthly[0].Multiple = ((int)eventData.Recurrence.RecurrenceMultiple).ToString();

                    this.Recurrence[0].ReoccursMonthly[0].RepeatMonthBy = eventData.Recurrence.RecurrenceType == Jallavik.Cms.Common.RecurrenceType.MonthlyByDate ? "date" : "day";
                    this.Recurrence[0].ReoccursMonthly[0].DayOfMonth = eventData.Recurrence.DayOfMonth.ToString();

                    var daysMonthlyList = new System.Collections.Generic.List<rootRecurrenceReoccursMonthlyDaysOfWeek>();
                    var daysMonthly = new rootRecurrenceReoccursMonthlyDaysOfWeek();
                    switch (eventData.Recurrence.Days)
                    {
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekdays:
                            daysMonthly.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekdays).ToString();
                            daysMonthlyList.Add(daysMonthly);
                            break;
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekends:
                            daysMonthly.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekends).ToString();
                            daysMonthlyList.Add(daysMonthly);
                            break;
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.All:
                            daysMonthly.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.All).ToString();
                            daysMonthlyList.Add(daysMonthly);
                            break;
                    }
                    if (daysMonthlyList.Count == 0)
                    {
                        foreach (Jallavik.Cms.Common.RecurrenceDaysOfWeek value in System.Enum.GetValues(typeof(Jallavik.Cms.Common.RecurrenceDaysOfWeek)))
                        {
                            if ((value != Cms.Common.RecurrenceDaysOfWeek.NoDays)
                                && ((value & eventData.Recurrence.Days) == value))
                            {
                                var day = new rootRecurrenceReoccursMonthlyDaysOfWeek();
                                day.Value = ((int)value).ToString();
                                daysMonthlyList.Add(day);
                            }
                        }
                    }
                    this.Recurrence[0].ReoccursMonthly[0].DaysOfWeek = new rootRecurrenceReoccursMonthlyDaysOfWeek[daysMonthlyList.Count];
                    daysMonthlyList.CopyTo(this.Recurrence[0].ReoccursMonthly[0].DaysOfWeek);
                    break;
                case Jallavik.Cms.Common.RecurrenceType.Yearly:
                    this.Recurrence[0].ReoccursYearly = new rootRecurrenceReoccursYearly[1];
                    this.Recurrence[0].ReoccursYearly[0] = new rootRecurrenceReoccursYearly();
                    this.Recurrence[0].ReoccursYearly[0].numOccurences = ((int)eventData.Recurrence.Intervals).ToString();
                    this.Recurrence[0].ReoccursYearly[0].DayOfMonth = ((int)eventData.Recurrence.DayOfMonth).ToString();
                    this.Recurrence[0].ReoccursYearly[0].Month = ((int)eventData.Recurrence.Month).ToString();
                    this.Recurrence[0].ReoccursYearly[0].Multiple = ((int)eventData.Recurrence.RecurrenceMultiple).ToString();

                    var daysYearlyList = new System.Collections.Generic.List<rootRecurrenceReoccursYearlyDaysOfWeek>();
                    var daysYearly = new rootRecurrenceReoccursYearlyDaysOfWeek();
                    switch (eventData.Recurrence.Days)
                    {
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekdays:
                            daysYearly.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekdays).ToString();
                            daysYearlyList.Add(daysYearly);
                            break;
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekends:
                            daysYearly.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.Weekends).ToString();
                            daysYearlyList.Add(daysYearly);
                            break;
                        case Jallavik.Cms.Common.RecurrenceDaysOfWeek.All:
                            daysYearly.Value = ((int)Jallavik.Cms.Common.RecurrenceDaysOfWeek.All).ToString();
                            daysYearlyList.Add(daysYearly);
                            break;
                    }
                    if (daysYearlyList.Count == 0)
                    {
                        foreach (Jallavik.Cms.Common.RecurrenceDaysOfWeek value in System.Enum.GetValues(typeof(Jallavik.Cms.Common.RecurrenceDaysOfWeek)))
                        {
                            if ((value != Cms.Common.RecurrenceDaysOfWeek.NoDays)
                                && ((value & eventData.Recurrence.Days) == value))
                            {
                                var day = new rootRecurrenceReoccursYearlyDaysOfWeek();
                                day.Value = ((int)value).ToString();
                                daysYearlyList.Add(day);
                            }
                        }
                    }
                    this.Recurrence[0].ReoccursYearly[0].DaysOfWeek = new rootRecurrenceReoccursYearlyDaysOfWeek[daysYearlyList.Count];
                    daysYearlyList.CopyTo(this.Recurrence[0].ReoccursYearly[0].DaysOfWeek);
                    break;
            }
        }

        private void LoadEvent(Jallavik.Cms.Common.Calendar.WebEventData eventData)
        {
            eventData.DisplayTitle = this.DisplayTitle;
            eventData.Description = this.DescriptionText;
            eventData.Location = this.Location;

            if (string.IsNullOrEmpty(this.OriginalTimeZone))
            {
                eventData.OriginalTimeZone = eventData.CurrentTimeZone;
            }
            else
            {
                eventData.OriginalTimeZone = Jallavik.Cms.Common.TimeZoneInfo.GetTimeZoneInfo(this.OriginalTimeZone);
            }

            DateTime eventInstanceStart;
            if (!DateTime.TryParseExact(this.OriginalStart, "s", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, out eventInstanceStart))
            {
                eventInstanceStart = DateTime.MinValue;
            }
            eventData.OriginalStartUtc = eventInstanceStart;
        }

        private void LoadRecurrenceData(Jallavik.Cms.Common.Calendar.WebEventData eventData)
        {
            if ((null != this.Recurrence) && (0 != this.Recurrence.Length))
            {
                var thisRoot = this.Recurrence[0];
                
                Jallavik.Cms.Common.RecurrenceData.CreateNonRecurrence();
                bool isRecurrenceData = true;
                int multiple = 0;
                Jallavik.Cms.Common.RecurrenceDaysOfWeek days = Jallavik.Cms.Common.RecurrenceDaysOfWeek.NoDays;

                Jallavik.Cms.Common.RecurrenceType recType = (Jallavik.Cms.Common.RecurrenceType)Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(thisRoot.RecurrenceType);
                switch (recType)
                {
                    case Jallavik.Cms.Common.RecurrenceType.Daily:
                        if ((null == thisRoot.ReoccursDaily) || (0 == thisRoot.ReoccursDaily.Length))
                        {
                            isRecurrenceData = false;
                            break;
                        }
                        var dailyRecurrence = thisRoot.ReoccursDaily[0];
                        multiple = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dailyRecurrence.Multiple);
                        break;


                    case Jallavik.Cms.Common.RecurrenceType.Weekly:
                        if ((null == thisRoot.ReoccursWeekly) || (0 == thisRoot.ReoccursWeekly.Length))
                        {
                            isRecurrenceData = false;
                            break;
                        }
                        var weeklyRecurrence = thisRoot.ReoccursWeekly[0];
                        multiple = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(weeklyRecurrence.Multiple);
                        days = GetDaysOfWeek(weeklyRecurrence.DaysOfWeek);
                        break;


                    case Jallavik.Cms.Common.RecurrenceType.MonthlyByDate:
                    case Jallavik.Cms.Common.RecurrenceType.MonthlyByDay:
                        if ((null == thisRoot.ReoccursMonthly) || (0 == thisRoot.ReoccursMonthly.Length))
                        {
                            isRecurrenceData = false;
                            break;
                        }
                        var monthlyRecurrence = thisRoot.ReoccursMonthly[0];
                        multiple = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(monthlyRecurrence.Multiple);
                        recType = (monthlyRecurrence.RepeatMonthBy == "date") ? Jallavik.Cms.Common.RecurrenceType.MonthlyByDate : ((monthlyRecurrence.RepeatMonthBy == "day") ? Jallavik.Cms.Common.RecurrenceType.MonthlyByDay : recType);
                        break;


                    case Jallavik.Cms.Common.RecurrenceType.Yearly:
                        if ((null == thisRoot.ReoccursYearly) || (0 == thisRoot.ReoccursYearly.Length))
                        {
                            isRecurrenceData = false;
                            break;
                        }
                        var yearlyRecurrence = thisRoot.ReoccursYearly[0];
                        multiple = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(yearlyRecurrence.Multiple);
                        break;


                    default:
                        isRecurrenceData = false;
                        break;
                }
                if (!isRecurrenceData)
                {
                    eventData.Recurrence = Jallavik.Cms.Common.RecurrenceData.CreateNonRecurrence();
                    return;
                }

                int dayOfMonth = eventData.EventStartUtc.Day;
                int month = eventData.EventStartUtc.Month;

                switch (recType)
                {
                    case Jallavik.Cms.Common.RecurrenceType.Daily:
                        eventData.Recurrence = Jallavik.Cms.Common.RecurrenceData.CreateDailyRecurrence(multiple);
                        break;

                    case Jallavik.Cms.Common.RecurrenceType.Weekly:
                        eventData.Recurrence = Jallavik.Cms.Common.RecurrenceData.CreateWeeklyRecurrence(multiple, days);
                        break;

                    case Jallavik.Cms.Common.RecurrenceType.MonthlyByDate:
                        eventData.Recurrence = Jallavik.Cms.Common.RecurrenceData.CreateMonthlyByDateRecurrence(multiple, dayOfMonth);
                        break;
                    case Jallavik.Cms.Common.RecurrenceType.MonthlyByDay:
                        eventData.Recurrence = Jallavik.Cms.Common.RecurrenceData.CreateMonthlyByDayRecurrence(multiple, eventData.EventStartUtc);
                        break;
                    case Jallavik.Cms.Common.RecurrenceType.Yearly:
                        eventData.Recurrence = Jallavik.Cms.Common.RecurrenceData.CreateYearlyRecurrence(multiple, month, dayOfMonth);
                        break;
                    default:
                        eventData.Recurrence = Jallavik.Cms.Common.RecurrenceData.CreateNonRecurrence();
                        break;

                }

            eventData.Recurrence.EndDateUtc = CalendarUtility.GetDate(thisRoot.RecurrenceEndDate, DateTime.MaxValue);
            eventData.Recurrence.OriginatingTimeZone = eventData.OriginalTimeZone;          
            }
        }
        private Jallavik.Cms.Common.RecurrenceDaysOfWeek GetDaysOfWeek(rootRecurrenceReoccursWeeklyDaysOfWeek[] daysOfWeekArray)
        {
            Jallavik.Cms.Common.RecurrenceDaysOfWeek days=Jallavik.Cms.Common.RecurrenceDaysOfWeek.NoDays;
            foreach(var dayOfWeek in daysOfWeekArray)
            {
                days |= (Jallavik.Cms.Common.RecurrenceDaysOfWeek)Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dayOfWeek.Value);
            }
            return days;
        }
    }
}
