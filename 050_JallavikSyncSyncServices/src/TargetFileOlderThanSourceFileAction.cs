namespace Jallavik.Sync.SyncServices
{
    using Jallavik.FileSync.Common;
    using System;

    /// <summary>
    /// <para>This delegate file helps to find out status of  local and remote file.</para>
    /// </summary>
    
    internal static class TargetFileOlderThanSourceFileAction
    {
        /// <summary>
        /// Method to process local file age status on remote server
        /// </summary>
        /// <param name="parameters"></param>
        /// <returns></returns>
        internal static byte[] HandleRequestForPeer(object[] parameters)
        {
            if (parameters.Length < 2)
            {
                return null;
            }
            string fullFileName = parameters[0].ToString();
            DateTime lastModifiedDateTimeUtc = DateTime.Parse(parameters[1].ToString());
            FileAgeStatus localFileAge = new FileAgeStatus();
            System.IO.FileInfo remoteFileInfo = new System.IO.FileInfo(fullFileName);
            if (lastModifiedDateTimeUtc > remoteFileInfo.LastWriteTimeUtc)
            {
                localFileAge.Status = StatusOfFileAge.IsOlder;
            }
            else if (lastModifiedDateTimeUtc < remoteFileInfo.LastWriteTimeUtc)
            {
                localFileAge.Status = StatusOfFileAge.IsNewer;
            }
            else
            {
                localFileAge.Status = StatusOfFileAge.IsEqual;
            }

            return BinaryObjectSerializer<FileAgeStatus>.Serialize(localFileAge);
        }
    }
}
