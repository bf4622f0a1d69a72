/*
 * Plain data holder summarizing one saved cart for a listing: name, id, last-update time as text,
 * item count and subtotal as display text. Fields start empty or zero, and setters store values as
 * given.
 */
namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    public class SavedCart : ISavedCart
    {
        private string _name = string.Empty;
        private long _id = 0;
        /// <summary>
        /// CartModel fills this with DateModified.ToString(), so its format follows the current
        /// culture.
        /// </summary>
        private string _lastUpdated = string.Empty;
        private int _count = 0;
        #region ISavedCart Members

        public string Name
        {
            get
            {
                return this._name;
            }
            set
            {
                this._name = value;
            }
        }

        public long Id
        {
            get
            {
                return this._id;
            }
            set
            {
                this._id = value;
            }
        }

        public string LastUpdated
        {
            get
            {
                return this._lastUpdated;
            }
            set
            {
                this._lastUpdated = value;
            }
        }

        public int Count
        {
            get
            {
                return _count;
            }
            set
            {
                _count = value;
            }
        }

        /// <summary>
        /// Holds formatted currency text from CartModel.GetCartSubtotal, which returns empty for a
        /// cart without a positive id.
        /// </summary>
        private string _subtotal = string.Empty;
        public string Subtotal
        {
            get
            {
                return _subtotal;
            }
            set
            {
                _subtotal = value;
            }
        }
        #endregion
    }
}
