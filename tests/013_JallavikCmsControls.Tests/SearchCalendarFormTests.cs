/*
 * Exercises calendar-form and captcha jobs that need no database. A minimal AdvancedFormBase
 * subclass holds the event fields as plain properties, along with its own recurrence pattern and
 * range. The form is placed inside a bare Control so that the edit and insert templates'
 * ExtractValues can turn it into the scheduler's value dictionary. The captcha test checks
 * generated codes against a character class for each captcha type.
 */
using System;
using System.Collections.Specialized;
using System.Web.UI;
using Jallavik.Cms.Common;
using Jallavik.Cms.Controls.WebCalendarForms;
using Telerik.Web.UI;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>The search, calendar and form family's jobs that run without a database.</summary>
    public class SearchCalendarFormTests
    {
        /// <summary>
        /// Pattern and Range return the same instances on every get, so the test can fill them
        /// through the getters before extraction; Metadata and Image are fixed values.
        /// </summary>
        private class EventForm : AdvancedFormBase
        {
            private readonly RecurrencePattern _pattern = new RecurrencePattern();
            private readonly RecurrenceRange _range = new RecurrenceRange();
            public override string Title { get; set; }
            public override string Location { get; set; }
            public override string Subject { get; set; }
            public override long Folder { get; set; }
            public override bool AllDay { get; set; }
            public override string TaxonomyIDs { get; set; }
            public override DateTime OriginalStartDateTime { get; set; }
            public override DateTime Start { get; set; }
            public override RecurrencePattern Pattern { get { return _pattern; } }
            public override RecurrenceRange Range { get { return _range; } }
            public override string Metadata { get { return "<meta/>"; } }
            public override string ManualAliasName { get; set; }
            public override string ManualAliasExtension { get; set; }
            public override bool IsEventSearchable { get; set; }
            public override string Image { get { return string.Empty; } }
        }

        [Fact]
        public void CalendarFormGivesTheEventsValuesWithItsEndAndRecurrence()
        {
            // A start of 9:00 plus the range's 90-minute duration gives the expected End of 10:30;
            // Folder 42 comes back as the string "42".
            EventForm form = new EventForm { Title = "Board meeting", Subject = "Board meeting", Folder = 42, Start = new DateTime(2026, 3, 2, 9, 0, 0) };
            form.Range.Start = form.Start;
            form.Range.EventDuration = TimeSpan.FromMinutes(90);
            form.Range.MaxOccurrences = 4;
            // Weekly on Mondays with four occurrences is expected to appear in the rule as
            // FREQ=WEEKLY;INTERVAL=1;COUNT=4;BYDAY=MO.
            form.Pattern.Frequency = RecurrenceFrequency.Weekly;
            form.Pattern.DaysOfWeekMask = RecurrenceDay.Monday;
            Control container = new Control();
            container.Controls.Add(form);

            IOrderedDictionary values = new AdvancedEditTemplate(new RadScheduler()).ExtractValues(container);

            Assert.Equal(new DateTime(2026, 3, 2, 10, 30, 0), values["End"]);
            Assert.Equal("42", values["Folder"]);
            Assert.Contains("RRULE:FREQ=WEEKLY;INTERVAL=1;COUNT=4;BYDAY=MO", (string)values["RecurrenceRule"]);
        }

        [Fact]
        public void CalendarFormGivesNoRuleForAnEventThatDoesNotRecur()
        {
            // Pattern and range stay at their defaults, and the insert template is expected to
            // give an empty string, not a rule, for them.
            EventForm form = new EventForm { Start = new DateTime(2026, 3, 2, 9, 0, 0) };
            Control container = new Control();
            container.Controls.Add(form);

            IOrderedDictionary values = new AdvancedInsertTemplate(new RadScheduler()).ExtractValues(container);

            Assert.Equal(string.Empty, values["RecurrenceRule"]);
        }

        [Fact]
        public void CaptchaCodeHoldsOnlyTheCharactersOfItsKind()
        {
            // Codes of 12 and 40 characters give each regex a longer sample to check position by
            // position.
            string digits = EkCaptcha.GenerateRandomCode(EkEnumeration.CaptchaType.Numeric, 12);
            string letters = EkCaptcha.GenerateRandomCode(EkEnumeration.CaptchaType.Alphabet, 12);
            string mixed = EkCaptcha.GenerateRandomCode(EkEnumeration.CaptchaType.Hybrid, 40);

            Assert.Matches("^[0-9]{12}$", digits);
            // The expected character classes leave out some letters, and the hybrid class also
            // leaves out zero; these regexes fix exactly which characters each kind may use.
            Assert.Matches("^[A-NP-Za-hj-np-z]{12}$", letters);
            Assert.Matches("^[1-9A-NP-Za-hj-np-z]{40}$", mixed);
        }
    }
}
