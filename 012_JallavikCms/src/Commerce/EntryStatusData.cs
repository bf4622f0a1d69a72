/*
 * Pairs an entry status code, which starts as "A", with a status language that starts at zero;
 * EntryData carries the same two values with the same defaults.
 */
using System;
using Jallavik.Cms.Common;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{
    [Serializable]
    public class EntryStatusData
    {
        public EntryStatusData()
        { }

        private int _statusLanguage;
        private string _entryStatus = "A";       // Entry Status

        #region Properties
         /// <summary>
        /// Entry Status
        /// </summary>
        public string Status { get { return this._entryStatus; } set { this._entryStatus = value; } }
        public int StatusLanguage
        {
            get { return _statusLanguage; }
            set { _statusLanguage = value; }
        }
        #endregion
    }
}
