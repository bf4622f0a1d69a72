using System ;
using Microsoft.WindowsAzure ;
using Microsoft.WindowsAzure.StorageClient ;

namespace Jallavik.Cloud.Azure 
{
    /// <summary>
    /// Helper funtion to manager exceptions thrown by the storage client.
    /// </summary>
    internal static class AzureStorageException
    {
        /// <summary>
        /// Throw an app exception from a storage client exception
        /// </summary>
        internal static void Throw ( StorageClientException e ) 
        {
            // storage client doesn't wrap certain exceptions - need to throw our own
            if (e.ErrorCode == StorageErrorCode.BlobNotFound || e.ErrorCode == StorageErrorCode.ConditionFailed)
            {
                throw new ApplicationException( "Storage Error or Concurrency Violation", e );
            }
        }

        /// <summary>
        /// Throw an app exception from a storage exception
        /// </summary>
        internal static void Throw ( StorageException e ) 
        {
            // Only these codes are turned into ApplicationException; for any other code the method
            // returns without throwing.
            if (e.ErrorCode == StorageErrorCode.BlobAlreadyExists || e.ErrorCode == StorageErrorCode.ConditionFailed)
            {
                throw new ApplicationException( "Concurrency Violation", e );
            }
        }
    }
}
