using System;
using Jallavik.Cms.Commerce.KPI.Provider;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.KPI
{
    public class KPIManager
    {

        public Jallavik.Cms.Commerce.KPI.Provider.KPIProviderCollection Providers
        {
            get
            {
                return KPIProviderManager.Providers;
            }
        }

        public DateTime GetStartDateForKPIPeriod(EkEnumeration.KPIPeriod kpiPeriod)
        {
            // Index 0 of the pair is the start date.
            return GetDatesForKPIPeriod(kpiPeriod)[0];
        }

        public DateTime GetEndDateForKPIPeriod(EkEnumeration.KPIPeriod kpiPeriod)
        {
            // Index 1 is the end date; for periods that set no end, it is the current UTC time.
            return GetDatesForKPIPeriod(kpiPeriod)[1];
        }

        private DateTime[] GetDatesForKPIPeriod(EkEnumeration.KPIPeriod KPIPeriod)
        {
            // All dates use UTC; periods that set no end keep UtcNow as the end, so the range runs
            // up to the moment of the call.
            DateTime startDate = DateTime.UtcNow;
            DateTime endDate = DateTime.UtcNow;

            switch (KPIPeriod)
            {
                case EkEnumeration.KPIPeriod.Today:
                    //// Start today, no end day.
                    startDate = DateTime.UtcNow.Date;
                    break;
                case EkEnumeration.KPIPeriod.Yesterday:
                    //// Start yesterday, end today.
                    startDate = DateTime.UtcNow.AddDays(-1).Date;
                    endDate = DateTime.UtcNow.Date;
                    break;
                case EkEnumeration.KPIPeriod.Last7Days:
                    // Start 7 days ago, end today.
                    startDate = DateTime.UtcNow.AddDays(-7).Date;
                    endDate = DateTime.UtcNow.Date;
                    break;
                case EkEnumeration.KPIPeriod.LastMonth:
                    // Start a month ago, end today.
                    startDate = DateTime.UtcNow.AddMonths(-1).Date;
                    endDate = DateTime.UtcNow.Date;
                    break;
                case EkEnumeration.KPIPeriod.Last3Months:
                    // Start 3 months ago, end today.
                    startDate = DateTime.UtcNow.AddMonths(-3).Date;
                    endDate = DateTime.UtcNow.Date;
                    break;
                case EkEnumeration.KPIPeriod.LastYear:
                    // Start a year ago, end today.
                    startDate = DateTime.UtcNow.AddYears(-1).Date;
                    endDate = DateTime.UtcNow.Date;
                    break;
                case EkEnumeration.KPIPeriod.ThisWeek:
                    // Start at the beginning of this week.
                    startDate = DateTime.UtcNow.AddDays(-((int)DateTime.UtcNow.DayOfWeek)).Date;
                    break;
                case EkEnumeration.KPIPeriod.LastWeek:
                    // Start at the beginning of last week, end at the beginning of this week.
                    startDate = DateTime.UtcNow.AddDays(-((int)DateTime.UtcNow.DayOfWeek)).Date;
                    startDate = startDate.AddDays(-7);
                    // Adding 7 days back to the start gives the Sunday that begins this week.
                    endDate = startDate.AddDays(7);
                    break;
                case EkEnumeration.KPIPeriod.Week2Week:
                    // Start at the beginning of last week.
                    startDate = DateTime.UtcNow.AddDays(-((int)DateTime.UtcNow.DayOfWeek)).Date;
                    startDate = startDate.AddDays(-7);
                    break;
                case EkEnumeration.KPIPeriod.MonthToToday:
                    // Start this month.
                    startDate = DateTime.UtcNow.AddDays(1 - DateTime.UtcNow.Date.Day).Date;
                    break;
                case EkEnumeration.KPIPeriod.LastFullMonth:
                    // Start last month, end this month.
                    startDate = DateTime.UtcNow.AddDays(1 - DateTime.UtcNow.Date.Day).AddMonths(-1).Date;
                    endDate = DateTime.UtcNow.Date.AddDays(1 - DateTime.UtcNow.Date.Day).Date;
                    break;
                case EkEnumeration.KPIPeriod.LastMonthToToday:
                    // Start last month.
                    startDate = DateTime.UtcNow.AddDays(1 - DateTime.UtcNow.Date.Day).AddMonths(-1).Date;
                    break;
                case EkEnumeration.KPIPeriod.LastFullQuarter:
                    // Start on the first of the month 3 months ago, end on the first of this month.
                    startDate = DateTime.UtcNow.AddDays(1 - DateTime.UtcNow.Date.Day).AddMonths(-3).Date;
                    endDate = DateTime.UtcNow.Date.AddDays(1 - DateTime.UtcNow.Date.Day).Date;
                    break;
                case EkEnumeration.KPIPeriod.LastFullCalendarYear:
                    // Start on January 1 of last year, end on January 1 of this year.
                    startDate = DateTime.UtcNow.AddDays(1 - DateTime.UtcNow.DayOfYear).Date.AddYears(-1);
                    // The end is January 1 of this year, so the range
                    // covers the whole previous year.
                    endDate = DateTime.UtcNow.AddDays(1 - DateTime.UtcNow.DayOfYear).Date;
                    break;
                case EkEnumeration.KPIPeriod.YearToToday:
                    // Start start of this year.
                    startDate = DateTime.UtcNow.AddDays(1 - DateTime.UtcNow.DayOfYear).Date;
                    break;
                case EkEnumeration.KPIPeriod.YearToTodayWeekends:
                    // Start start of last year, end start of this year.
                    startDate = DateTime.UtcNow.AddDays(1 - DateTime.UtcNow.DayOfYear).Date.AddYears(-1);
                    endDate = DateTime.UtcNow.AddDays(1 - DateTime.UtcNow.DayOfYear).Date;
                    break;
                case EkEnumeration.KPIPeriod.LastFullYear:
                    // Start on the previous year, end today.
                    startDate = DateTime.UtcNow.AddDays(1 - DateTime.UtcNow.DayOfYear).Date.AddYears(-1);
                    break;
            }
            return new DateTime[] { startDate, endDate };
        }
    }
}
