/*
 * Checks the start and end dates KPIManager gives for its KPI periods against dates worked out
 * here from the current UTC date. The rolling periods end today, and the last full quarter ends on
 * the first day of this month.
 */
using System;
using Jallavik.Cms.Commerce.KPI;
using Jallavik.Cms.Common;
using Xunit;

namespace Jallavik.Cms.Commerce.Tests
{
    public class KpiPeriodEndTests
    {
        [Fact]
        public void TheLastDaysMonthsAndYearRunUpToToday()
        {
            var kpi = new KPIManager();
            DateTime today = DateTime.UtcNow.Date;

            Assert.Equal(today.AddDays(-7), kpi.GetStartDateForKPIPeriod(EkEnumeration.KPIPeriod.Last7Days));
            Assert.Equal(today, kpi.GetEndDateForKPIPeriod(EkEnumeration.KPIPeriod.Last7Days));
            Assert.Equal(today, kpi.GetEndDateForKPIPeriod(EkEnumeration.KPIPeriod.LastMonth));
            Assert.Equal(today, kpi.GetEndDateForKPIPeriod(EkEnumeration.KPIPeriod.Last3Months));
            Assert.Equal(today, kpi.GetEndDateForKPIPeriod(EkEnumeration.KPIPeriod.LastYear));
        }

        [Fact]
        public void TheLastFullQuarterRunsThreeWholeMonths()
        {
            var kpi = new KPIManager();
            // If today falls in month m, the expected quarter starts on the first of month m-3 and
            // ends on the first of month m, so the current month is left out.
            DateTime thisMonth = new DateTime(DateTime.UtcNow.Year, DateTime.UtcNow.Month, 1);

            Assert.Equal(thisMonth.AddMonths(-3), kpi.GetStartDateForKPIPeriod(EkEnumeration.KPIPeriod.LastFullQuarter));
            Assert.Equal(thisMonth, kpi.GetEndDateForKPIPeriod(EkEnumeration.KPIPeriod.LastFullQuarter));
        }
    }
}
