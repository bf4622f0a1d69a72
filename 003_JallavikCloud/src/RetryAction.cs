/*
 * Runs an action and, on any exception, waits retryTimeout milliseconds and tries again, up to
 * numRetries extra times, then rethrows the last exception. With numRetries 2 there are at most
 * three attempts; 0 or less means a single attempt.
 */
using Microsoft.WindowsAzure.StorageClient;
using System;
using System.Threading;
using System.Xml.Serialization;

namespace Jallavik.Cloud
{
    class RetryAction
    {
        internal static void Execute(Action action, int numRetries, int retryTimeout)
        {
            if (action == null) throw new ArgumentNullException("action");

            do
            {
                try
                {
                    action();
                    break;
                }
                catch
                {
                    if (numRetries > 0)
                    {
                        Thread.Sleep(retryTimeout);
                        continue;
                    }
                    throw;
                }
            } while (numRetries-- > 0);
        }
    }
}
