/*
 * Checks the CMS TimeZoneInfo (aliased to keep it apart from System.TimeZoneInfo). It converts UTC
 * to and from a zone found by its IANA name and writes the zone's VTIMEZONE section for iCalendar.
 */
using System;
using Xunit;
using CmsTimeZone = Jallavik.Cms.Common.TimeZoneInfo;

namespace Jallavik.Cms.Tests
{
    public class TimeZoneTests
    {
        [Fact]
        public void EventTimesConvertThroughTheStoredZoneAndExportAsVTimeZone()
        {
            CmsTimeZone zone = CmsTimeZone.GetTimeZoneInfo("America/New_York");

            // July is daylight time at UTC-4, so 20:00 UTC is 16:00 local. January is standard
            // time at UTC-5, so 09:30 local is 14:30 UTC.
            Assert.Equal(new DateTime(2024, 7, 1, 16, 0, 0), CmsTimeZone.ConvertUtcToTimeZone(new DateTime(2024, 7, 1, 20, 0, 0), zone));
            Assert.Equal(new DateTime(2024, 1, 15, 14, 30, 0), zone.ConvertToUtc(new DateTime(2024, 1, 15, 9, 30, 0)));
            // 02:30 on the spring-forward day does not exist; it is taken as 03:30 daylight time.
            Assert.Equal(new DateTime(2024, 3, 10, 7, 30, 0), zone.ConvertToUtc(new DateTime(2024, 3, 10, 2, 30, 0)));

            string section = zone.GetICalTimeZoneSection();
            Assert.StartsWith("BEGIN:VTIMEZONE\r\nTZID:", section);
            // DTSTART is matched by day range only: 8 to 14 March for the second Sunday, and 1 to
            // 7 November for the first Sunday.
            Assert.Matches("BEGIN:DAYLIGHT\r\nDTSTART:\\d{4}03(0[89]|1[0-4])T020000\r\nTZOFFSETFROM:-0500\r\nTZOFFSETTO:-0400\r\nRRULE:FREQ=YEARLY;BYMONTH=3;BYDAY=2SU\r\nEND:DAYLIGHT", section);
            Assert.Matches("BEGIN:STANDARD\r\nDTSTART:\\d{4}110[1-7]T020000\r\nTZOFFSETFROM:-0400\r\nTZOFFSETTO:-0500\r\nRRULE:FREQ=YEARLY;BYMONTH=11;BYDAY=1SU\r\nEND:STANDARD", section);
            Assert.EndsWith("END:VTIMEZONE\r\n", section);
        }
    }
}
