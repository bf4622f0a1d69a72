/*
 * Checks that an event list handed to EventRadScheduleProvider reaches a RadScheduler in week
 * view. The provider is built from one CalendarDataSource holding two events. The scheduler is
 * then asked for its visible appointments and rendered to a string, and the asserts compare the
 * appointment's id, category class and markup with what falls in the selected week.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Web.UI;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Controls.CalendarProvider;
using Telerik.Web.UI;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>The family's controls once the core (EkWebControl) is in: the web calendar's events through the scheduler.</summary>
    public class SearchCalendarControlTests
    {
        /// <summary>
        /// Builds a minimal event in the system time zone, with current and original zone set to
        /// the same value, language 1033 and a one-hour duration; only the id, title and UTC start
        /// vary per call.
        /// </summary>
        private static WebEventData Event(long id, string title, DateTime startUtc)
        {
            WebEventData ev = new WebEventData();
            ev.CurrentTimeZone = ev.OriginalTimeZone = Jallavik.Cms.Common.TimeZoneInfo.GetSystemTimeZone();
            ev.Id = id;
            ev.LanguageId = 1033;
            ev.DisplayTitle = title;
            ev.EventStartUtc = startUtc;
            ev.Duration = TimeSpan.FromHours(1);
            return ev;
        }

        [Fact]
        public void CalendarShowsTheEventsOfItsListThatFallInTheVisibleWeek()
        {
            // The test expects the red back colour of this source to come out as the rsCategoryRed
            // class on its appointment.
            CalendarDataSource source = new CalendarDataSource { sourceType = SourceType.EventList, backColor = EventColor.Red };
            source.eventList.Add(Event(5, "Board <meeting>", new DateTime(2026, 3, 4, 12, 0, 0, DateTimeKind.Utc)));
            // This event lies more than a month after the selected date, so it falls outside the
            // week view and must be absent from both the appointment list and the HTML.
            source.eventList.Add(Event(6, "Next month", new DateTime(2026, 4, 20, 12, 0, 0, DateTimeKind.Utc)));
            RadScheduler scheduler = new RadScheduler { SelectedView = SchedulerViewType.WeekView, SelectedDate = new DateTime(2026, 3, 4) };
            scheduler.Provider = new EventRadScheduleProvider(new List<CalendarDataSource> { source }, false, 1033, ref scheduler);

            IList<Appointment> shown = scheduler.VisibleAppointments();
            StringWriter html = new StringWriter();
            // Rendering into a StringWriter gives the markup that the title checks search.
            scheduler.RenderControl(new HtmlTextWriter(html));

            Assert.Single(shown);
            // The expected id carries the event id 5 and the language 1033.
            Assert.Equal("0.5.1033_0", shown[0].ID);
            Assert.Equal("rsCategoryRed", shown[0].CssClass);
            // The angle brackets in the title must come out HTML-encoded in the rendered markup.
            Assert.Contains("Board &lt;meeting&gt;", html.ToString());
            Assert.DoesNotContain("Next month", html.ToString());
        }
    }
}
