namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Defines state for fixing filesync time stamps on the client- or server-side EWS clone file.
    /// </summary>
    [Serializable]
    public class FileSyncTimeStampFixState
    {
        /// <summary>
        /// Lookup of file attributes and their time stamps.
        /// </summary>
        private static ConcurrentDictionary<IFileAttributes, DateTime> _fileAttributesTimeLookUp
            = new ConcurrentDictionary<IFileAttributes, DateTime>();

        /// <summary>
        /// Initializes this instance.
        /// </summary>
        internal void Initialize()
        {
            if (_fileAttributesTimeLookUp == null)
            {
                _fileAttributesTimeLookUp = new ConcurrentDictionary<IFileAttributes, DateTime>();
            }
        }

        /// <summary>
        /// Adds the specified attribute.
        /// </summary>
        /// <param name="attribute">The attribute.</param>
        /// <param name="time">The time.</param>
        public void Add(IFileAttributes attribute, DateTime time)
        {
            if (attribute == null)
            {
                return;
            }

            try
            {
                // A later Add for the same attribute replaces its time; key equality follows the
                // IFileAttributes implementation.
                _fileAttributesTimeLookUp.AddOrUpdate(attribute, time, (key, value) => time);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Removes the specified attribute.
        /// </summary>
        /// <param name="attribute">The attribute.</param>
        public void Remove(IFileAttributes attribute)
        {
            if (attribute == null)
            {
                return;
            }

            try
            {
                DateTime oldTimeStamp;
                // Removing a missing attribute is a no-op.
                _fileAttributesTimeLookUp.TryRemove(attribute, out oldTimeStamp);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Gets this instance.
        /// </summary>
        /// <param name="secondsBoundary">The seconds boundary.</param>
        /// <returns>List of attribute vs time stamp pairs.</returns>
        public List<KeyValuePair<IFileAttributes, DateTime>> Get(int secondsBoundary)
        {
            // Only entries at least secondsBoundary seconds old are returned, for example 60 gives
            // entries added a minute or more ago. Stored times are compared with UtcNow, so they
            // need to be UTC.
            IEnumerable<KeyValuePair<IFileAttributes, DateTime>> enumerable 
                = _fileAttributesTimeLookUp.Where(p => (DateTime.UtcNow - p.Value).TotalSeconds >= secondsBoundary).Take(1000); // 1000 at a time will not hurt.
            return enumerable.ToList();
        }

        /// <summary>
        /// Counts this instance.
        /// </summary>
        /// <returns>Count of elements.</returns>
        public int Count()
        {
            return _fileAttributesTimeLookUp.Count;
        }
    }
}
