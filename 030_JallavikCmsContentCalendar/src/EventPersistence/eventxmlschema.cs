using System;
using System.Xml.Serialization;
using System.Diagnostics;
using System.Xml.Schema;
using System.Xml;

namespace Jallavik.Cms.Content.Calendar.EventPersistence
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public partial class rootRecurrence
    {

        private string recurrenceTypeField;

        private string recurrenceEndDateField;

        private string originatingTimeZoneField;

        private rootRecurrenceReoccursDaily[] reoccursDailyField;

        private rootRecurrenceReoccursWeekly[] reoccursWeeklyField;

        private rootRecurrenceReoccursMonthly[] reoccursMonthlyField;

        private rootRecurrenceReoccursYearly[] reoccursYearlyField;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string OriginatingTimeZone
        {
            get
            {
                return this.originatingTimeZoneField;
            }
            set
            {
                this.originatingTimeZoneField = value;
            }
        }


        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string RecurrenceType
        {
            get
            {
                return this.recurrenceTypeField;
            }
            set
            {
                this.recurrenceTypeField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string RecurrenceEndDate
        {
            get
            {
                return this.recurrenceEndDateField;
            }
            set
            {
                this.recurrenceEndDateField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("ReoccursDaily", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public rootRecurrenceReoccursDaily[] ReoccursDaily
        {
            get
            {
                return this.reoccursDailyField;
            }
            set
            {
                this.reoccursDailyField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("ReoccursWeekly", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public rootRecurrenceReoccursWeekly[] ReoccursWeekly
        {
            get
            {
                return this.reoccursWeeklyField;
            }
            set
            {
                this.reoccursWeeklyField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("ReoccursMonthly", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public rootRecurrenceReoccursMonthly[] ReoccursMonthly
        {
            get
            {
                return this.reoccursMonthlyField;
            }
            set
            {
                this.reoccursMonthlyField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("ReoccursYearly", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public rootRecurrenceReoccursYearly[] ReoccursYearly
        {
            get
            {
                return this.reoccursYearlyField;
            }
            set
            {
                this.reoccursYearlyField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public partial class rootRecurrenceReoccursDaily
    {

        private string multipleField;

        private rootRecurrenceReoccursDailyDaysOfWeek[] daysOfWeekField;

        private string numOccurencesField;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Multiple
        {
            get
            {
                return this.multipleField;
            }
            set
            {
                this.multipleField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string numOccurences
        {
            get
            {
                return this.numOccurencesField;
            }
            set
            {
                this.numOccurencesField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("DaysOfWeek", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public rootRecurrenceReoccursDailyDaysOfWeek[] DaysOfWeek
        {
            get
            {
                return this.daysOfWeekField;
            }
            set
            {
                this.daysOfWeekField = value;
            }
        }
    }




    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public partial class rootRecurrenceReoccursWeekly
    {

        private string multipleField;

        private string numOccurencesField;

        private rootRecurrenceReoccursWeeklyDaysOfWeek[] daysOfWeekField;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Multiple
        {
            get
            {
                return this.multipleField;
            }
            set
            {
                this.multipleField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string numOccurences
        {
            get
            {
                return this.numOccurencesField;
            }
            set
            {
                this.numOccurencesField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("DaysOfWeek", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public rootRecurrenceReoccursWeeklyDaysOfWeek[] DaysOfWeek
        {
            get
            {
                return this.daysOfWeekField;
            }
            set
            {
                this.daysOfWeekField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public partial class rootRecurrenceReoccursMonthly
    {

        private string multipleField;

        private string numOccurencesField;

        private string repeatMonthByField;

        private string dayOfMonthField;

        private rootRecurrenceReoccursMonthlyDaysOfWeek[] daysOfWeekField;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Multiple
        {
            get
            {
                return this.multipleField;
            }
            set
            {
                this.multipleField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string numOccurences
        {
            get
            {
                return this.numOccurencesField;
            }
            set
            {
                this.numOccurencesField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DayOfMonth
        {
            get
            {
                return this.dayOfMonthField;
            }
            set
            {
                this.dayOfMonthField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string RepeatMonthBy
        {
            get
            {
                return this.repeatMonthByField;
            }
            set
            {
                this.repeatMonthByField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("DaysOfWeek", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public rootRecurrenceReoccursMonthlyDaysOfWeek[] DaysOfWeek
        {
            get
            {
                return this.daysOfWeekField;
            }
            set
            {
                this.daysOfWeekField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public partial class rootRecurrenceReoccursYearly
    {

        private string dayOfMonthField;

        private string monthField;

        private rootRecurrenceReoccursYearlyDaysOfWeek[] daysOfWeekField;

        private string multipleField;

        private string numOccurencesField;

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Multiple
        {
            get
            {
                return this.multipleField;
            }
            set
            {
                this.multipleField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Month
        {
            get
            {
                return this.monthField;
            }
            set
            {
                this.monthField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("DaysOfWeek", Form = System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable = true)]
        public rootRecurrenceReoccursYearlyDaysOfWeek[] DaysOfWeek
        {
            get
            {
                return this.daysOfWeekField;
            }
            set
            {
                this.daysOfWeekField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DayOfMonth
        {
            get
            {
                return this.dayOfMonthField;
            }
            set
            {
                this.dayOfMonthField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string numOccurences
        {
            get
            {
                return this.numOccurencesField;
            }
            set
            {
                this.numOccurencesField = value;
            }
        }
    }
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public partial class rootRecurrenceReoccursDailyDaysOfWeek
    {

        private string valueField;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string Value
        {
            get
            {
                return this.valueField;
            }
            set
            {
                this.valueField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public partial class rootRecurrenceReoccursWeeklyDaysOfWeek
    {

        private string valueField;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string Value
        {
            get
            {
                return this.valueField;
            }
            set
            {
                this.valueField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public partial class rootRecurrenceReoccursMonthlyDaysOfWeek
    {

        private string valueField;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string Value
        {
            get
            {
                return this.valueField;
            }
            set
            {
                this.valueField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    public partial class rootRecurrenceReoccursYearlyDaysOfWeek
    {

        private string valueField;

        [System.Xml.Serialization.XmlTextAttribute()]
        public string Value
        {
            get
            {
                return this.valueField;
            }
            set
            {
                this.valueField = value;
            }
        }
    }
}
