/*
 * Blocks work on an EWS instance whose start-up failed by reading the two nullable start-up flags
 * in EwsMemoryState and throwing a separate exception type for each. A null flag means start-up
 * has not reported a result yet, so it does not block the caller.
 */
#region

using System.Net;

#endregion

namespace Jallavik.FileSync.Common
{
    public static class EwsServiceValidator
    {
        /// <summary>
        /// Throws an exception when the EWS instance did not start up properly
        /// </summary>
        public static void PreventExecutionIfEWSDidNotStartUpProperly()
        {
            // The non-secure flag is checked first, so when both flags are false the caller sees
            // NonSecureServicesNotInitializedException.
            if (EwsMemoryState.NonSecureServicesInitialized != null)
            {
                if (!EwsMemoryState.NonSecureServicesInitialized.Value)
                {
                    throw new NonSecureServicesNotInitializedException(string.Format("The EWS instance on {0} did not start-up properly. Set debug=1 and restart EWS to diagnose and fix this issue.", Dns.GetHostName()));
                }
            }

            if (EwsMemoryState.SecureServicesInitialized != null)
            {
                if (!EwsMemoryState.SecureServicesInitialized.Value)
                {
                    throw new SecureServicesNotInitializedException(string.Format("The EWS instance on {0} did not start-up properly. Set debug=1 and restart EWS to diagnose and fix this issue.", Dns.GetHostName()));
                }
            }
        }
    }
}
