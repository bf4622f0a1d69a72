namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// I_savedCart interface.
    /// 
    /// Saved cart contract which is internal to the Commerce cart control.
    /// </summary>
    public interface ISavedCart
    {
        /// <summary>
        /// Cart name.
        /// </summary>
        string Name
        {
            // An empty name is shown as a localized placeholder.
            get;
            set;
        }

        /// <summary>
        /// Cart ID.
        /// </summary>
        long Id
        {
            get;
            set;
        }

        /// <summary>
        /// Last updated date.
        /// </summary>
        string LastUpdated
        {
            // Stored as text and parsed with DateTime.Parse, so it must hold a parsable date.
            get;
            set;
        }

        /// <summary>
        /// Cart size.
        /// </summary>
        int Count
        {
            get;
            set;
        }

        /// <summary>
        /// Cart sub-total.
        /// </summary>
        string Subtotal
        {
            // Subtotal is text, written to the XML unchanged.
            get;
            set;
        }
    }
}
