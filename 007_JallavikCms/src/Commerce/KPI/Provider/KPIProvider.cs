/*
 * Abstract base for configured KPI providers. Subclasses expose an indicator name, current and
 * previous periods and values with their formatted forms, and fill these in Calculate from a
 * caller-supplied criteria object. RequestInformation is fetched from the factory on every access.
 */
using Jallavik.Cms.Common;
using System.Configuration.Provider;

namespace Jallavik.Cms.Commerce.KPI.Provider
{
    public abstract class KPIProvider : ProviderBase, IKPI
    {
        public abstract string Indicator { get; }
        public abstract EkEnumeration.KPIPeriod CurrentPeriod { get; set; }
        public abstract EkEnumeration.KPIPeriod PreviousPeriod { get; set; }
        public abstract decimal CurrentValue { get; set; }
        public abstract decimal PreviousValue { get; set; }
        public abstract string FormatedCurrentValue { get; }
        public abstract string FormatedPreviousValue { get; }
        public abstract void Calculate(object criteriaObject);

        protected EkRequestInformation RequestInformation
        {
            get
            {
                // Resolved on each use so the current request's context is returned.
                return ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            }
        }
    }
}
