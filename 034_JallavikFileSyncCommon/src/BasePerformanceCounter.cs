/*
 * Creates a performance counter category once and then sets up the counters a subclass tracks,
 * recording failure instead of throwing so the host keeps running without counters. The
 * constructor calls InitializeCounters. That first creates the category from the subclass's
 * AddCounterCreationData, deleting and recreating it when RecreatePerfCounters is true, and then
 * calls InitializeStatePerformanceCounters. Two private flags hold the outcome of each step, and
 * InitializeFailed combines them. CanSetOrIncrementPerformanceCounter checks them, plus a
 * per-counter flag, before a counter is touched.
 */
using System;
using System.Diagnostics;

namespace Jallavik.FileSync.Common
{
    public abstract class BasePerformanceCounter
    {
        private bool initializeFailed = false;
        private bool initializeWorkingPerfCountersFailed = false;
        protected abstract bool RecreatePerfCounters { get; }
        protected abstract void AddCounterCreationData(CounterCreationDataCollection counters);
        protected abstract void InitializeStatePerformanceCounters();
        public abstract void Initialize();
        public abstract void IncrementTotalExceptions();

        /// <summary>
        /// The abstract members run from here, before any derived constructor body, so overrides
        /// must not depend on fields that body sets.
        /// </summary>
        protected BasePerformanceCounter(string categoryName, string categoryHelp)
        {
            InitializeCounters(categoryName, categoryHelp);
        }

        protected virtual void InitializePerformanceCounters(string categoryName, string categoryHelp)
        {
            try
            {
                // Deleting here makes the next Exists check false, so the category is rebuilt from
                // the current counter list.
                if (PerformanceCounterCategory.Exists(categoryName) && RecreatePerfCounters)
                {
                    PerformanceCounterCategory.Delete(categoryName);
                }

                if (!PerformanceCounterCategory.Exists(categoryName))
                {
                    var counterCollection = new CounterCreationDataCollection();
                    AddCounterCreationData(counterCollection);
                    PerformanceCounterCategory.Create(categoryName, categoryHelp, PerformanceCounterCategoryType.SingleInstance, counterCollection);
                }
            }
            catch (Exception e)
            {
                // Failure is logged and latched rather than thrown; later checks through
                // InitializeFailed then report the counters as unusable.
                Console.WriteLine(e.ToString());
                initializeFailed = true;
            }
        }

        /// <summary>
        /// Can reset the working perf counters by deleting the installed counters and try re-installing
        /// </summary>
        protected virtual void InitializeWorkingPerformanceCounters()
        {
            try
            {
                // State counters are skipped when the category could not be created, leaving the
                // second flag clear.
                if (InitializeFailed())
                {
                    return;
                }

                InitializeStatePerformanceCounters();
            }
            catch (Exception e)
            {
                Console.WriteLine(e.ToString());
                initializeWorkingPerfCountersFailed = true;
            }
        }

        protected virtual bool InitializeFailed()
        {
            return initializeFailed || initializeWorkingPerfCountersFailed;
        }

        protected virtual void InitializeCounters(string categoryName, string categoryHelp)
        {
            InitializePerformanceCounters(categoryName, categoryHelp);
            InitializeWorkingPerformanceCounters();
        }

        protected virtual bool CanSetOrIncrementPerformanceCounter(ref bool failureState, string failMessage)
        {
            try
            {
                // Returns true only when both setup steps succeeded and the caller's own flag is
                // clear; if this check throws, the caller's flag is latched so later calls return
                // false at once.
                if (InitializeFailed() || failureState)
                {
                    return false;
                }

                return true;
            }
            catch
            {
                failureState = true;
            }

            return false;
        }
    }
}
