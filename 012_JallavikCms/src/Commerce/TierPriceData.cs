using System;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// TierPriceData represents an individual tier price for a catalog entry
    /// </summary>
    [Serializable]
    public class TierPriceData : CmsData<TierPriceData>, IComparable<TierPriceData>
    {
        /// <summary>
        /// Zero means an id has not been assigned yet; the shorter constructors pass 0.
        /// </summary>
        private long _id;
        private int _quantity;
        /// <summary>
        /// Defaults to zero; Validate rejects only negative values, so a free tier is allowed.
        /// </summary>
        private decimal _salePrice = 0.00M;
        /// <summary>
        /// Left at the enum's default value unless a caller sets it; Clone does not copy it.
        /// </summary>
        private EkEnumeration.DataState _state;
        /// <summary>
        /// Zero means no recurrence. PricingData.Validate overwrites this for recurring prices.
        /// </summary>
        private long _recurrenceId;

        /// <summary>
        /// Initializes a new instance of the TierPrice class.
        /// </summary>
        public TierPriceData()
        {
        }

        /// <summary>
        /// Initializes a new instance of the TierPrice class.
        /// </summary>
        /// <param name="quantity">The quantity the tier applies to.</param>
        /// <param name="salePrice">The catalog entry sale price when the quantity is at the tier level.</param>
        public TierPriceData(int quantity, decimal salePrice)
            : this(quantity, salePrice, 0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the TierPrice class.
        /// </summary>
        /// <param name="quantity">The quantity the tier applies to.</param>
        /// <param name="salePrice">The catalog entry sale price when the quantity is at the tier level.</param>
        /// <param name="id">The tier price ID.</param>
        public TierPriceData(int quantity, decimal salePrice, long id)
            : this(quantity, salePrice, id, 0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the TierPrice class.
        /// </summary>
        /// <param name="quantity">The quantity the tier applies to.</param>
        /// <param name="salePrice">The catalog entry sale price when the quantity is at the tier level.</param>
        /// <param name="id">The tier price ID.</param>
        /// <param name="recurrenceId">The tier's recurrence type</param>
        public TierPriceData(int quantity, decimal salePrice, long id, long recurrenceId)
        {
            // DataState is not set here and keeps its default value.
            this._id = id;
            this._quantity = quantity;
            this._salePrice = salePrice;
            this._recurrenceId = recurrenceId;
        }

        /// <summary>
        /// Gets or sets the data state.
        /// </summary>
        public EkEnumeration.DataState DataState { get { return this._state; } set { this._state = value; } }

        /// <summary>
        /// Gets or sets the tier prices ID.
        /// </summary>
        public long Id { get { return this._id; } set { this._id = value; } }

        /// <summary>
        /// Gets or sets the quantity the tier applies to.
        /// </summary>
        [RangeValidator(1, RangeBoundaryType.Inclusive, 0, RangeBoundaryType.Ignore, MessageTemplateResourceType = typeof(Jallavik.Cms.Contracts.Errors), MessageTemplateResourceName = "TierPricing_QuantityNegative")]
        public int Quantity { get { return this._quantity; } set { this._quantity = value; } }

        /// <summary>
        /// Gets or sets the catalog entry sale price when the quantity is at the tier level..
        /// </summary>
        public decimal SalePrice { get { return this._salePrice; } set { this._salePrice = value; } }

        /// <summary>
        /// Gets / Sets the recurrence value.
        /// </summary>
        public long RecurrenceId { get { return this._recurrenceId; } set { this._recurrenceId = value; } }

        /// <summary>
        /// Returns a ValidationResults object containing a list of errors in the object, if any.
        /// </summary>
        /// <returns>ValidationResults</returns>
        public override Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults Validate()
        {
            // The base validation applies the attribute rules, including Quantity of at least 1,
            // and the sale price check is added after it.
            Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults results = base.Validate();
            if (this.SalePrice < 0M)
                results.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(Jallavik.Cms.Contracts.Errors.TierPricing_PriceCannotBenegative, this, "SalePrice", "", null));
            return results;
        }

        /// <summary>
        /// Copies all properties and returns new instance
        /// </summary>
        /// <returns>New instance containing copy of all properties</returns>
        public TierPriceData Clone()
        {
            // The copy leaves out DataState, so a clone always starts in the default state.
            return new TierPriceData(this._quantity, this._salePrice, this._id, this._recurrenceId);
        }

        /// <summary>
        /// Compares tier based on quantity. - Returns an indication of whether the quantities of this instance precede, follow, or appear in the
        ///same position in the sort order as the quantities of the value parameter. 
        /// </summary>
        /// <param name="other">The tier to compare with.</param>
        /// <returns>A value indicating the relative order of this instance and <paramref name="other"/>.</returns>
        public int CompareTo(TierPriceData other)
        {
            // Orders tiers by quantity only, so tiers with equal quantity sort as equal whatever
            // their price. A null argument throws.
            return this.Quantity.CompareTo(other.Quantity);
        }
    }
}
