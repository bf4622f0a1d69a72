namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;

    /// <summary>
    /// Represents the ews state object.
    /// </summary>
    [Serializable]
    public class EWSState
    {
        /// <summary>
        /// Represents internal flag that determines that whether the state object changed or not.
        /// </summary>
        [NonSerialized]
        private bool _changed;
        /// <summary>
        /// Internal dictionary object.
        /// </summary>
        private Dictionary<string, string> _idFileNameLookUp = new Dictionary<string, string>();
        /// <summary>
        /// object for locking _idFileNameLookUp;
        /// </summary>
        [NonSerialized]
        private static object _idFileNameLookUpSyncLock = new object();

        /// <summary>
        /// Initializes a new instance of the <see cref="EWSState" /> class.
        /// </summary>
        public EWSState()
        {
        }

        /// <summary>
        /// Marks the change.
        /// </summary>
        private void MarkChange()
        {
            this._changed = true;
        }

        /// <summary>
        /// Initializes this instance.
        /// </summary>
        internal void Initialize()
        {
            // A deserialized instance skips field initializers, so Initialize has to run after
            // loading to rebuild a missing dictionary.
            if (this._idFileNameLookUp == null)
            {
                this._idFileNameLookUp = new Dictionary<string, string>();
            }

            if(_idFileNameLookUpSyncLock == null)
            {
                _idFileNameLookUpSyncLock = new object();
            }
        }

        /// <summary>
        /// Gets the id file name.
        /// </summary>
        /// <param name="hashCode">The hash code.</param>
        /// <param name="criteria">The criteria.</param>
        /// <returns>
        /// Id file name.
        /// </returns>
        public string GetIdFileName(string hashCode, IdFileNameCriteria criteria)
        {
            string idFileName;

            // The old key was the lowercased local and remote roots joined by ">>", for example
            // "c:\\site>>\\\\web2\\site".
            string localRemoteCriteria = (criteria.LocalRootFolderPath + ">>" + criteria.RemoteRootFolderPath).ToLower();
            lock (_idFileNameLookUpSyncLock)
            {
                // Entries kept under the old root-pair key are removed, so only hash-code keys are
                // left afterwards.
                if (this._idFileNameLookUp.ContainsKey(localRemoteCriteria))
                {
                    // Let us take out the old value.
                    this._idFileNameLookUp.Remove(localRemoteCriteria);
                    this.MarkChange();
                }

                // The same hash code always gets the same id file name once it is stored.
                if (this._idFileNameLookUp.ContainsKey(hashCode))
                {
                    DebugWriter.WriteLine("filesync", "The pre-existing id file name (with existing 8.6.1 hash code) is: " + this._idFileNameLookUp[hashCode], 1);
                    return this._idFileNameLookUp[hashCode];
                }

                // A new name has the form filesync_ followed by a hyphenated Guid and .id.
                idFileName = String.Format("filesync_{0}.id", Guid.NewGuid().ToString("D", CultureInfo.InvariantCulture));
                DebugWriter.WriteLine("filesync", "The newly created id file name (with new 8.6.1 hash code) is: " + idFileName, 1);
                // Add and the ContainsKey check are under one lock, so two callers cannot both
                // create names for the same hash code.
                this._idFileNameLookUp.Add(hashCode, idFileName);
                this.MarkChange();

            }
            return idFileName;
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="EWSState" /> is changed.
        /// </summary>
        /// <value>
        /// <c>true</c> if changed; otherwise, <c>false</c>.
        /// </value>
        internal bool Changed
        {
            get
            {
                return this._changed;
            }

            set
            {
                this._changed = value;
            }
        }
    }
}
