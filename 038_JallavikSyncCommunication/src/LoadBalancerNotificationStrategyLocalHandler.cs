/*
 * Passes load-balancing run events (before start, after completion, after error) to pluggable
 * notification strategies. Each hook converts the queued files and the profile into the CMS
 * core-service types, merges the receiving server names into the part of the profile that matches
 * how the run was started, and calls every strategy in turn. An exception from one strategy is
 * logged and the loop moves on to the next. An exception during conversion is logged and
 * swallowed, so callers never see one. The strategy list is loaded lazily from ObjectFactory under
 * the key "LoadBalancerNotification".
 */
using System.Collections.Generic;
using Jallavik.FileSync.Common;
using Cast = Jallavik.Cms.CoreService;
using Jallavik.Cms;
using System.Linq;
using System;

namespace Jallavik.Sync.Communication
{
    internal class LoadBalancerNotificationStrategyLocalHandler
    {
        /// <summary>
        /// Starts as an empty list rather than null, so the first read of StrategyList triggers the
        /// load.
        /// </summary>
        private static List<Jallavik.Cms.Extensibility.LoadBalancerNotificationStrategy> _strategyList = new List<Jallavik.Cms.Extensibility.LoadBalancerNotificationStrategy>();

        /// <summary>
        /// Loads again on every read while the list is null or empty. With no strategies
        /// configured, each hook calls ObjectFactory again. If the load throws, the previous list
        /// is returned unchanged.
        /// </summary>
        internal static List<Jallavik.Cms.Extensibility.LoadBalancerNotificationStrategy> StrategyList
        {
            get
            {
                if (_strategyList == null || _strategyList.Count == 0)
                {
                    try
                    {
                        _strategyList = ObjectFactory.GetStrategyList<Jallavik.Cms.Extensibility.LoadBalancerNotificationStrategy>("LoadBalancerNotification");
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex);
                    }
                }
                return _strategyList;
            }
        }

        /// <summary>
        /// Adds each non-blank name once to the file-watcher or eSync receiving list of the
        /// profile. For example, the names "a", "" and "a" on a file-watcher profile add "a" only
        /// once and skip the blank. A null or empty list leaves the profile unchanged.
        /// </summary>
        static void SetReceivingServerNames(Cast.LoadBalanceProfile apiProfile, List<string> receivingServerNames)
        {
            if (receivingServerNames != null && receivingServerNames.Count > 0)
            {
                try
                {
                    for (int i = 0; i < receivingServerNames.Count; i++)
                    {
                        if (!string.IsNullOrEmpty(receivingServerNames[i]))
                        {
                            // Because the eSync branch is an else-if, it is also tried when this
                            // test fails only because the name is already in the file-watcher
                            // list.
                            if ((apiProfile.InitiatedByFileWatcher()) && !apiProfile.FileWatcherProfile.ReceivingServerNames.Contains(receivingServerNames[i]))
                            {
                                apiProfile.FileWatcherProfile.ReceivingServerNames.Add(receivingServerNames[i]);
                            }
                            else if ((apiProfile.InitiatedByESync()) && !apiProfile.ESyncProfile.ReceivingServerNames.Contains(receivingServerNames[i]))
                            {
                                apiProfile.ESyncProfile.ReceivingServerNames.Add(receivingServerNames[i]);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Names added before the exception stay on the profile, and the hook still
                    // runs the strategies.
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }

        /// <summary>
        /// Calls each strategy's OnBeforeRunStart with the converted files and profile.
        /// </summary>
        internal static void OnBeforeRunStart(List<LoadBalanceQueuedFile> files, LoadBalancingProfile profile, List<string> receivingServerNames)
        {
            try
            {

                // A null file list throws here, and the outer catch logs it, so no strategy runs.
                List<Cast.LoadBalancedFile> loadBalancedFiles = files.Select(p => p.ToLoadBalancedFileInstance()).ToList();
                Cast.LoadBalanceProfile apiProfile = profile.ToLoadBalanceProfileInstance();
                SetReceivingServerNames(apiProfile, receivingServerNames);
                // Each hook reads StrategyList again, so a list that was empty earlier can load on
                // a later event.
                foreach (Jallavik.Cms.Extensibility.LoadBalancerNotificationStrategy strategy in StrategyList)
                {
                    try
                    {
                        strategy.OnBeforeRunStart(loadBalancedFiles, apiProfile);
                    }
                    catch (Exception xcp)
                    {
                        // Logs the failing strategy's full type name under the joined "dbsync" and
                        // "error" category, then the exception itself.
                        ConsoleWriter.WriteLine(WriterCategories.Join("dbsync", "error" ), string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName));
                        ConsoleWriter.WriteLine(xcp);
                    }
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Same sequence as OnBeforeRunStart, but calls OnAfterRunComplete.
        /// </summary>
        internal static void OnAfterRunComplete(List<LoadBalanceQueuedFile> files, LoadBalancingProfile profile, List<string> receivingServerNames)
        {
            try
            {

                List<Cast.LoadBalancedFile> loadBalancedFiles = files.Select(p => p.ToLoadBalancedFileInstance()).ToList();
                Cast.LoadBalanceProfile apiProfile = profile.ToLoadBalanceProfileInstance();
                SetReceivingServerNames(apiProfile, receivingServerNames);
                foreach (Jallavik.Cms.Extensibility.LoadBalancerNotificationStrategy strategy in StrategyList)
                {
                    try
                    {
                        strategy.OnAfterRunComplete(loadBalancedFiles, apiProfile);
                    }
                    catch (System.Exception xcp)
                    {
                        ConsoleWriter.WriteLine(WriterCategories.Join("dbsync", "error"), string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName));
                        ConsoleWriter.WriteLine(xcp);
                    }
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Same sequence again; the run's exception is passed to every strategy as it was received.
        /// </summary>
        internal static void OnAfterRunError(Exception ex, List<LoadBalanceQueuedFile> files, LoadBalancingProfile profile, List<string> receivingServerNames)
        {
            try
            {

                List<Cast.LoadBalancedFile> loadBalancedFiles = files.Select(p => p.ToLoadBalancedFileInstance()).ToList();
                Cast.LoadBalanceProfile apiProfile = profile.ToLoadBalanceProfileInstance();
                SetReceivingServerNames(apiProfile, receivingServerNames);
                foreach (Jallavik.Cms.Extensibility.LoadBalancerNotificationStrategy strategy in StrategyList)
                {
                    try
                    {
                        strategy.OnAfterRunError(ex, loadBalancedFiles, apiProfile);
                    }
                    catch (System.Exception xcp)
                    {
                        ConsoleWriter.WriteLine(WriterCategories.Join("dbsync", "error"), string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName));
                        ConsoleWriter.WriteLine(xcp);
                    }
                }
            }
            catch (Exception exc)
            {
                // The catch variable is named differently from the parameter ex, because C# does
                // not allow a local to reuse the name of a parameter in scope.
                ConsoleWriter.WriteLine(exc);
            }
        }
    }
}
