using System.Linq;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Key Preformance Indicator (KPI)
    /// </summary>
    public interface IKPI
    {
        /// <summary>
        /// KPI name
        /// </summary>
        string Indicator { get; }

        /// <summary>
        /// The period from when the KPI begins
        /// </summary>
        EkEnumeration.KPIPeriod CurrentPeriod { get; set; }
        /// <summary>
        /// The period that the previous value is compared against.
        /// </summary>
        EkEnumeration.KPIPeriod PreviousPeriod { get; set; }

        /// <summary>
        /// The value for CurrentPeriod; Calculate sets it.
        /// </summary>
        decimal CurrentValue { get; set; }
        /// <summary>
        /// The value for PreviousPeriod; Calculate sets it.
        /// </summary>
        decimal PreviousValue { get; set; }

        /// <summary>
        /// Formates the value, usually with the currency
        /// </summary>
        string FormatedCurrentValue { get; }
        /// <summary>
        /// The previous value formatted for display, usually with the currency.
        /// </summary>
        string FormatedPreviousValue { get; }

        /// <summary>
        /// Performs all business logic to set the two values
        /// </summary>
        /// <param name="criteriaObject"></param>
        void Calculate(object criteriaObject);
    } // End Public Interface 
} // End Namespace
