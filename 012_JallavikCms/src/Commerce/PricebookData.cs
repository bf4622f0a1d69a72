/*
 * Plain data holder for a price book: an id, a name, a description and an enabled flag.
 */
namespace Jallavik.Cms.Commerce
{
    using System;

    [Serializable]
    public class PricebookData
    {
        #region Fields

        private long _pricebookId;
        /// <summary>
        /// Name and description start as empty strings rather than null.
        /// </summary>
        private string _description = string.Empty;
        private string _pricebookName = string.Empty;
        /// <summary>
        /// A new price book is enabled unless IsEnabled is set to false.
        /// </summary>
        private bool _isEnabled = true;
        private DateTime _dateCreated = DateTime.MinValue;
        private DateTime _dateModified = DateTime.MaxValue;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the PricebookData class.
        /// </summary>
        public PricebookData() { }

        #endregion

        #region Public properties

        /// <summary>
        /// Backed by _pricebookId; 0 until assigned.
        /// </summary>
        public long Id
        {
            get { return _pricebookId; }
            set { _pricebookId = value; }
        }

        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }

        public string PricebookName
        {
            get { return _pricebookName; }
            set { _pricebookName = value; }
        }

        public bool IsEnabled
        {
            get { return _isEnabled; }
            set { _isEnabled = value; }
        }

        #endregion

    }
} //Namespace: Jallavik.Cms.Commerce
